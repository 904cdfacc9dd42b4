// Loads an XML document synchronously: its document, or null when it can't be had.
function LoadXMLDoc(url) {
    try {
        var xhr = new XMLHttpRequest();
        xhr.open('GET', url, false);
        xhr.send();
        return xhr.status == 200 ? xhr.responseXML : null;
    } catch (e) {
        return null;
    }
}
