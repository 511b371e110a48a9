// Tag box with suggestions: ACSplit asks the handler (ajax, the typed text as postVar) for tags as JSON
// [{value, display}] and lists them under the box; a choice replaces the text after the last separator.
(function ($) {
  $.fn.ACSplit = function (options) {
    var o = $.extend({ ajax: 'ajax.ashx', postVar: 'value', splittotal: ',', maxInputLength: 30, useCache: false }, options);
    return this.each(function () {
      var box = $(this), list = $('<ul class="acsplit-list"></ul>').hide().insertAfter(box), cache = {};
      function show(items) {
        list.empty();
        $.each(items, function (i, item) {
          $('<li></li>').text(item.display).click(function () {
            var text = box.val(), at = text.lastIndexOf(o.splittotal);
            box.val((at >= 0 ? text.substring(0, at + 1) : '') + item.display + o.splittotal);
            list.hide(); box.focus();
          }).appendTo(list);
        });
        list.toggle(items.length > 0);
      }
      box.attr('autocomplete', 'off').keyup(function () {
        var text = box.val();
        if (text.length > o.maxInputLength) return;
        var part = text.substring(text.lastIndexOf(o.splittotal) + 1);
        if ($.trim(part) == '') { list.hide(); return; }
        if (o.useCache && cache[text]) { show(cache[text]); return; }
        var data = {}; data[o.postVar] = text;
        $.getJSON(o.ajax, data, function (items) { cache[text] = items; show(items); });
      });
    });
  };
})(jQuery);
