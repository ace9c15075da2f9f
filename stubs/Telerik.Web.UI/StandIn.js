/* Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), which no package registry serves: the client
   functions this program's pages call - $find(id).ajaxRequest(arg) / .get_value(), GetRadWindowManager() with
   getActiveWindow, getWindowById, and the windows' setUrl, get_contentFrame, set_width - written from those
   calls. Plain DOM; requests are ordinary postbacks. */
var TelerikStandIn = TelerikStandIn || (function () {
  var objs = {}, managers = [], active = null;

  // $find looks up the stand-in's objects first, then ASP.NET AJAX components.
  function hook() {
    if (window.$find && window.$find.standIn) return;
    var find0 = window.$find;
    window.$find = function (id) { return objs[id] || (find0 ? find0.apply(this, arguments) : null); };
    window.$find.standIn = true;
  }

  // A popup window: a fixed frame with a title bar (close link) and an iframe, built when first used.
  function Win(o) {
    var w = this, el, frame, mask;
    w.id = o.id;
    function build() {
      if (el) return;
      mask = document.createElement('div');
      mask.style.cssText = 'display:none;position:fixed;left:0;top:0;width:100%;height:100%;background:#000;opacity:.3;z-index:9000';
      el = document.createElement('div');
      el.id = o.id;
      el.style.cssText = 'display:none;position:fixed;left:30px;top:30px;width:600px;background:#fff;border:1px solid #888;z-index:9001';
      el.innerHTML = '<div style="padding:4px 6px;background:#ddd"><a href="#" style="float:right;text-decoration:none">X</a><span></span></div>' +
        '<iframe frameborder="0" src="about:blank" style="display:block;width:100%;height:500px;border:0"></iframe>';
      el.getElementsByTagName('a')[0].onclick = function () { w.close(); return false; };
      frame = el.getElementsByTagName('iframe')[0];
      document.body.appendChild(mask);
      document.body.appendChild(el);
    }
    w.setUrl = function (url) { build(); frame.src = url; };
    w.get_contentFrame = function () { build(); return frame; };
    w.set_width = function (px) { build(); el.style.width = px + 'px'; };
    w.set_height = function (px) { build(); frame.style.height = (px - 30) + 'px'; };
    w.set_title = function (html) { build(); el.getElementsByTagName('span')[0].innerHTML = html; };
    w.show = function () { build(); if (o.modal) mask.style.display = ''; el.style.display = ''; active = w; };
    // Calls the OnClientBeforeClose function (window, eventArgs) first.
    w.close = function (arg) {
      var handler = o.onBeforeClose && window[o.onBeforeClose];
      if (handler) handler(w, { get_argument: function () { return arg; } });
      if (!el) return;
      el.style.display = 'none';
      mask.style.display = 'none';
      if (active === w) active = null;
    };
  }

  function Manager(windows) {
    var m = this, i;
    m.windows = [];
    for (i = 0; i < windows.length; i++) m.windows.push(new Win(windows[i]));
    m.getActiveWindow = function () { return active; };
    m.getWindowById = function (id) {
      for (var j = 0; j < m.windows.length; j++) if (m.windows[j].id == id) return m.windows[j];
      return null;
    };
    // Shows the first window with the url.
    m.open = function (url) {
      var w = m.windows[0];
      if (!w) return null;
      w.setUrl(url);
      w.show();
      return w;
    };
  }

  window.GetRadWindowManager = function () { return managers[0] || null; };

  return {
    ajax: function (id, uniqueId) { hook(); objs[id] = { ajaxRequest: function (arg) { __doPostBack(uniqueId, arg); } }; },
    combo: function (id) { hook(); objs[id] = { get_value: function () { return document.getElementById(id).value; } }; },
    manager: function (id, windows) { var m = new Manager(windows); managers.push(m); objs[id] = m; },
    // A tab of a tab strip: marks it selected, stores its index for the postback and shows its page view.
    tab: function (link, fieldId, index, viewId) {
      var links = link.parentNode.getElementsByTagName('a'), i, view = viewId && document.getElementById(viewId);
      for (i = 0; i < links.length; i++) links[i].className = i == index ? 'rtsLink rtsSelected' : 'rtsLink';
      document.getElementById(fieldId).value = index;
      if (view) {
        for (i = 0; i < view.parentNode.children.length; i++) {
          var v = view.parentNode.children[i];
          if (v.className == 'rmpView') v.style.display = v == view ? '' : 'none';
        }
      }
      return false;
    }
  };
})();
