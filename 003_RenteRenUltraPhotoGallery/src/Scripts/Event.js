// Events between the gallery's modules. The photo a module shows is the photo of the page's address
// (PhotoId, as the gallery's links give it). A module raises an event (a photo put in the cart) for the
// modules that listen to it; when no module of this page listens, the event waits in the browser's session
// storage until the page of one that does is opened.
var umgEvent = window.umgEvent || {
    listeners: {},
    photoId: function () {
        var m = /[?&]photoid=(\d+)/i.exec(location.search);
        return m ? parseInt(m[1], 10) : 0;
    },
    waiting: function (name) {
        return JSON.parse(sessionStorage.getItem('umgEvent.' + name) || '[]');
    },
    listen: function (name, fn) {
        (this.listeners[name] = this.listeners[name] || []).push(fn);
        var waiting = this.waiting(name);
        sessionStorage.removeItem('umgEvent.' + name);
        for (var i = 0; i < waiting.length; i++) fn(waiting[i]);
    },
    // true when a module of this page took the event
    raise: function (name, arg) {
        var fns = this.listeners[name] || [];
        if (fns.length == 0) {
            var waiting = this.waiting(name);
            waiting.push(arg);
            sessionStorage.setItem('umgEvent.' + name, JSON.stringify(waiting));
            return false;
        }
        for (var i = 0; i < fns.length; i++) fns[i](arg);
        return true;
    }
};
