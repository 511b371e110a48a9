// Runs a function once the page has loaded (at once when it has): the side modules then load the panel of
// their photo through their callbacks.
function umgOnLoad(fn) {
    if (document.readyState == 'complete') fn();
    else window.addEventListener('load', fn);
}
