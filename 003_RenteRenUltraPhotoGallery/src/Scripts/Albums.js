// The album lists of the upload and editing screens: an album that holds albums ("Title" without its
// item count) takes no items, so choosing it is undone.
function isclickable(select) {
    var option = select.options[select.selectedIndex];
    if (option && !/\(\d+\)$/.test(option.text)) {
        select.selectedIndex = select.getAttribute('data-last') || 0;
        return false;
    }
    select.setAttribute('data-last', select.selectedIndex);
    return true;
}
