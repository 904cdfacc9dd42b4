<%@ WebService Language="vb" CodeBehind="AnaesthesiaData.asmx.vb" Class="EMR_Data_AnaesthesiaData" %>
