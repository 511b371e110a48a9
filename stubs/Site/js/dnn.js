// Stand-in for DNN's client API script (dnn.js, dnn.xml.js, dnn.xmlhttp.js): the page's variables in the
// hidden field __dnnVariable, and callbacks to a control of the page.
var dnn = window.dnn || {};
dnn.vars = function () {
    var f = document.getElementById('__dnnVariable');
    return f && f.value ? JSON.parse(f.value) : {};
};
dnn.getVar = function (name) {
    var v = dnn.vars()[name];
    return v === undefined ? null : v;
};
dnn.setVar = function (name, value) {
    var f = document.getElementById('__dnnVariable'), o = dnn.vars();
    o[name] = value;
    if (f) f.value = JSON.stringify(o);
    return true;
};
dnn.xmlhttp = {
    doCallBack: function (controlId, arg, success, context, error) {
        var x = new XMLHttpRequest();
        x.open('POST', location.href, true);
        x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
        x.onreadystatechange = function () {
            if (x.readyState != 4) return;
            if (x.status == 200) { if (success) success(x.responseText, context, null); }
            else if (error) error(x.responseText, context, null);
        };
        x.send('__DNNCAPISCI=' + encodeURIComponent(controlId) + '&__DNNCAPISCP=' + encodeURIComponent(arg));
    }
};
