// Stand-in for the Virtual Pagination script (no registry serves it).
// Pages of a multi-page article: the elements of class "virtualpage" inside the container are shown one at a
// time, with the page numbers written into the navigation element.
function virtualpaginate(containerId, navId) {
  var container = document.getElementById(containerId), nav = document.getElementById(navId);
  if (!container || !nav) return;
  var pages = [], all = container.getElementsByTagName('div');
  for (var i = 0; i < all.length; i++) if ((' ' + all[i].className + ' ').indexOf(' virtualpage ') >= 0) pages.push(all[i]);
  function show(n) {
    for (var i = 0; i < pages.length; i++) pages[i].style.display = i == n ? '' : 'none';
    nav.innerHTML = '';
    for (var j = 0; j < pages.length; j++) {
      var a = document.createElement(j == n ? 'span' : 'a');
      a.appendChild(document.createTextNode(String(j + 1)));
      if (j != n) { a.href = '#'; a.onclick = (function (k) { return function () { show(k); return false; }; })(j); }
      nav.appendChild(a); nav.appendChild(document.createTextNode(' '));
    }
  }
  if (pages.length > 1) show(0);
}
