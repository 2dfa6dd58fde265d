// The client half of the AuthCode control: asks the page whether the typed code is right, keeps the answer
// in ___IsValidate for the form's submit check, and shows the loading, ok or error image of ___authStr.
var ___IsValidate = false;
function GetIsValidate(value) {
    var images = document.getElementById('___authStr').getElementsByTagName('img');
    images[0].style.display = '';
    images[1].style.display = 'none';
    images[2].style.display = 'none';
    var request = window.XMLHttpRequest ? new XMLHttpRequest() : new ActiveXObject('Microsoft.XMLHTTP');
    request.open('GET', location.pathname + '?___command=GetIsValidate&___param=' + encodeURIComponent(value) + '&___clientRandom=' + Math.random(), true);
    request.onreadystatechange = function () {
        if (request.readyState != 4) return;
        ___IsValidate = request.responseText.indexOf('True') == 0;
        images[0].style.display = 'none';
        images[___IsValidate ? 1 : 2].style.display = '';
    };
    request.send(null);
}
