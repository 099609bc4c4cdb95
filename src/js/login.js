// Enter in the password box clicks the sign-in link whose client id is given.
function DefaultButtonKeyPress(evt, buttonId) {
    var key = evt.which || evt.keyCode;
    if (key !== 13) return true;
    var button = document.getElementById(buttonId);
    if (!button) return true;
    if (evt.preventDefault) evt.preventDefault();
    if (button.click) button.click();
    else if (button.href) window.location.href = button.href;
    return false;
}
