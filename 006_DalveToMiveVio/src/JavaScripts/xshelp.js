// Help texts of the library's forms (XSHelp): a click on the icon shows or hides the text.
function xsToggleHelp(sId) {
  var oHelp = document.getElementById(sId);
  if (oHelp) oHelp.style.display = (oHelp.style.display == 'none') ? '' : 'none';
}
