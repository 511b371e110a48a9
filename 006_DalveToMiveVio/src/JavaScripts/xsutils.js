// Client functions of the document library's page and pop-ups.
var g_oDetailPanes = new Array();
var g_sIFrameId = '';
var g_sWidthElementId = '';
var g_iUploadFolderId = -1;

// Opens a pop-up window (the user picker, the downloader).
function popUp3(sUrl, sName) {
  var oWindow = window.open(sUrl, sName, 'width=640,height=480,resizable=yes,scrollbars=yes,status=no,toolbar=no,menubar=no');
  if (oWindow) oWindow.focus();
  return oWindow;
}

// Called before a pager button posts back; nothing to show while the page reloads.
function processRequest(sMessage) {
  return true;
}

// Shows the detail pane of the index given and hides the others (-1 hides them all).
function displayDetailPanes(iPane) {
  for (var i = 0; i < g_oDetailPanes.length; i++) {
    if (!g_oDetailPanes[i]) continue;
    var oPane = document.getElementById(g_oDetailPanes[i]);
    if (oPane) oPane.style.display = (i == iPane) ? '' : 'none';
  }
}

// Opens the upload pane (XSUploadDocument) for a folder through its Anthem callback.
function xsUploadDocument(iFolderId) {
  g_iUploadFolderId = iFolderId;
  Anthem_InvokeControlMethod(g_sXSUploadDocumentClientId, 'BindData', [-1, iFolderId], function () { displayDetailPanes(4); });
}

// The uploader is done: a document was added or replaced, or a zip was unpacked; the page
// opens again on the folder uploaded into (its xsfid parameter).
function fileUploaderExecuted(iDocumentId, sIsFolderModerated) {
  displayDetailPanes(-1);
  window.location.href = uploadFolderUrl();
}

function fileUploaderExecutedUnzip(sDocumentIds) {
  displayDetailPanes(-1);
  window.location.href = uploadFolderUrl();
}

function uploadFolderUrl() {
  var sUrl = window.location.href.replace(/#.*$/, '').replace(/[?&]xsfid=[^&]*/g, '');
  if (sUrl.indexOf('?') < 0) sUrl = sUrl.replace('&', '?');
  return sUrl + (sUrl.indexOf('?') < 0 ? '?' : '&') + 'xsfid=' + g_iUploadFolderId;
}

// A folder made by an unzip; the page is reloaded when the upload ends.
function updateTreeNodeAfterInsertCallback(sNodeId, sParentNodeId, sName) {
}

// The uploader page tells its width so the frame fits it.
function resizeIFrame(iWidth) {
  var oFrame = document.getElementById(g_sIFrameId);
  if (!oFrame) return;
  var oWidth = document.getElementById(g_sWidthElementId);
  if (oWidth && oWidth.offsetWidth < iWidth) oWidth.style.width = iWidth + 'px';
  try { oFrame.style.height = (oFrame.contentWindow.document.body.scrollHeight + 20) + 'px'; } catch (e) { }
}
