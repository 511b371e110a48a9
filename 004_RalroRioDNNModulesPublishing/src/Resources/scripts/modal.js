// The publishing pages' pop-up helper: opens an address in a centred window.
function pfOpenModal(url, width, height) {
    return window.open(url, 'pfmodal', 'width=' + (width || 600) + ',height=' + (height || 400) + ',scrollbars=1');
}
