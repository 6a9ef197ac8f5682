/* Stand-in for Telerik's client side (own code): dialogs (radalert/radconfirm), $find objects,
   popup windows, context menu, tabs, tree toggles, grid rows. Defined once per page. */
if (!window.$rad) (function () {
  var objs = {}, z = 3000;
  var css = '.radDlgMask{position:fixed;left:0;top:0;right:0;bottom:0;background:rgba(0,0,0,.3)}' +
    '.radDlg{position:fixed;left:50%;top:30%;transform:translate(-50%,-30%);background:#fff;border:1px solid #888;box-shadow:0 2px 12px #555;font:13px sans-serif;min-width:200px}' +
    '.radDlg .radT{background:#ddd;padding:4px 8px;font-weight:bold}.radDlg .radT a{float:right;cursor:pointer}.radDlg .radC{padding:10px}.radDlg .radB{text-align:center;padding:6px}' +
    '.radDlg .radB button{margin:0 4px;min-width:60px}.radDlg iframe{border:0;display:block}' +
    '.RadMenu ul{list-style:none;margin:0;padding:0}.RadMenu .rmRootGroup>li{display:inline-block;position:relative}.RadMenu li{position:relative}' +
    '.RadMenu a{display:block;padding:4px 10px;text-decoration:none;white-space:nowrap}.RadMenu .rmGroup{display:none;position:absolute;left:0;top:100%;background:#fff;border:1px solid #aaa;z-index:2000}' +
    '.RadMenu .rmGroup .rmGroup{left:100%;top:0}.RadMenu li:hover>.rmGroup{display:block}.rmVertical .rmRootGroup>li{display:block}.RadContextMenu .rmRootGroup>li{display:block}.RadContextMenu{background:#fff;border:1px solid #aaa}' +
    '.RadTabStrip ul{list-style:none;margin:0;padding:0}.RadTabStrip li{display:inline-block}.RadTabStrip a{display:block;padding:4px 12px;border:1px solid #aaa;border-bottom:0;text-decoration:none}' +
    '.RadTabStrip .rtsSelected a{font-weight:bold;background:#eee}.RadTreeView ul{list-style:none;margin:0 0 0 16px;padding:0}.RadTreeView .rtToggle{cursor:pointer;display:inline-block;width:12px}' +
    '.RadTreeView .rtSelected{font-weight:bold}.RadGrid table{border-collapse:collapse}.RadGrid th,.RadGrid td{border:1px solid #ccc;padding:2px 5px}.RadGrid .rgSelectedRow{background:#cde}';
  var st = document.createElement('style'); st.appendChild(document.createTextNode(css)); (document.head || document.documentElement).appendChild(st);
  function fn(f) { return typeof f == 'function' ? f : (f && typeof window[f] == 'function' ? window[f] : null); }
  function el(tag, cls, parent) { var e = document.createElement(tag); if (cls) e.className = cls; if (parent) parent.appendChild(e); return e; }
  function dlg(title, w, h, closeCb) {
    var mask = el('div', 'radDlgMask', document.body), d = el('div', 'radDlg', document.body);
    mask.style.zIndex = ++z; d.style.zIndex = ++z;
    if (w) d.style.width = w + 'px';
    var t = el('div', 'radT', d); t.appendChild(document.createTextNode(title || ''));
    var x = el('a', '', t); x.innerHTML = '&#215;';
    var box = { el: d, body: el('div', 'radC', d), close: function (v) { if (!d.parentNode) return; d.parentNode.removeChild(d); mask.parentNode.removeChild(mask); if (closeCb) closeCb(v); } };
    if (h) box.body.style.minHeight = (h - 60) + 'px';
    x.onclick = function () { box.close(null); };
    return box;
  }
  function msg(text, w, h, title, img, buttons, cb) {
    var b = dlg(title, w, h, function (v) { var f = fn(cb); if (f) f(v); });
    if (img !== '') { var i = el('img', '', b.body); i.src = img || 'data:image/svg+xml;base64,' + btoa('<svg xmlns="http://www.w3.org/2000/svg" width="32" height="32"><circle cx="16" cy="16" r="14" fill="#48c"/><text x="13" y="23" fill="#fff" font-size="18">i</text></svg>'); i.style.cssFloat = 'left'; i.style.marginRight = '8px'; }
    var c = el('div', '', b.body); c.innerHTML = text;
    var bb = el('div', 'radB', b.el);
    buttons.forEach(function (p) { var k = el('button', '', bb); k.type = 'button'; k.textContent = p[0]; k.onclick = function () { b.close(p[1]); }; });
    bb.firstChild.focus();
    return b;
  }
  window.radalert = function (text, w, h, title, cb, img) { return msg(text, w || 330, h || 100, title, img, [['OK', true]], cb); };
  window.radconfirm = function (text, cb, w, h, caller, title, img) { return msg(text, w || 330, h || 100, title, img, [['OK', true], ['Abbrechen', false]], cb); };
  function Win(id, url, w, h, auto, title, onclose) {
    this.id = id; this.url = url; this.w = w; this.h = h; this.auto = auto; this.title = title; this.onclose = onclose;
  }
  Win.prototype.setUrl = function (u) { this.url = u; };
  Win.prototype.show = function () {
    var me = this; if (me.box) return me;
    me.box = dlg(me.title, me.w + 2, 0, function (v) { me.box = null; var f = fn(me.onclose); if (f) f(me, { get_argument: function () { return v; } }); });
    var f = el('iframe', '', me.box.body); f.src = me.url; f.style.width = me.w + 'px'; f.style.height = me.h + 'px';
    me.box.body.style.padding = '0';
    f.radWindow = { close: function (v) { me.close(v); }, BrowserWindow: window, argument: null };
    if (me.auto) f.onload = function () { try { var d = f.contentWindow.document.documentElement; f.style.height = d.scrollHeight + 'px'; f.style.width = Math.max(me.w, d.scrollWidth) + 'px'; } catch (e) { } };
    return me;
  };
  Win.prototype.close = function (v) { if (this.box) this.box.close(v); };
  window.$rad = {
    call: function (f, s, a) { f = fn(f); return f ? f(s, a) : undefined; },
    reg: function (id, o) { objs[id] = o; return o; },
    ajax: function (id, uid) {
      $rad.reg(id, { ajaxRequest: function (a) { __doPostBack(uid, a == null ? '' : String(a)); }, ajaxRequestWithTarget: function (t, a) { __doPostBack(t, a == null ? '' : String(a)); } });
    },
    win: function (id, url, w, h, auto, title, onclose, show) {
      var o = objs[id] || $rad.reg(id, new Win(id, url, w, h, auto, title, onclose));
      if (show) setTimeout(function () { o.show(); }, 0);
    },
    ctx: function (id) {
      var m = document.getElementById(id);
      $rad.reg(id, {
        show: function (e) { e = e || window.event; document.body.appendChild(m); m.style.left = (e.pageX || 0) + 'px'; m.style.top = (e.pageY || 0) + 'px'; m.style.display = 'block'; if (e.preventDefault) e.preventDefault(); },
        hide: function () { m.style.display = 'none'; }
      });
      document.addEventListener('click', function () { m.style.display = 'none'; });
    },
    tab: function (a, i, mp, pv) {
      var ul = a.parentNode.parentNode, lis = ul.children;
      for (var k = 0; k < lis.length; k++) lis[k].className = lis[k] == a.parentNode ? 'rtsLI rtsSelected' : 'rtsLI';
      ul.previousSibling.value = i;
      var m = mp && document.getElementById(mp);
      if (m && pv >= 0) {
        var views = [], c = m.children;
        for (k = 0; k < c.length; k++) if (/\brmpView\b/.test(c[k].className)) views.push(c[k]);
        views.forEach(function (v, n) { v.style.display = n == pv ? '' : 'none'; });
        document.getElementById(mp + '_si').value = pv;
      }
      return false;
    },
    defbtn: function (f, b) {
      document.getElementById(f).addEventListener('keypress', function (e) {
        var t = e.target;
        if (e.keyCode == 13 && !/^(TEXTAREA|A|BUTTON|SELECT)$/.test(t.tagName) && t.type != 'submit') { e.preventDefault(); document.getElementById(b).click(); }
      });
    },
    toggle: function (s) { var ul = s.parentNode.querySelector('ul'); if (!ul) return; var open = ul.style.display == 'none'; ul.style.display = open ? '' : 'none'; s.innerHTML = open ? '&#8722;' : '+'; },
    row: function (tr, e, gid, uid, f, pb, sel, multi, onsel) {
      var t = e.target || e.srcElement;
      if (e.type == 'click' && t && t.closest && t.closest('a,input,button,select,textarea,label')) return;
      var g = objs[gid], it = $rad.item(tr, gid), args = { c: 0, get_itemIndexHierarchical: function () { return it.get_itemIndexHierarchical(); },
        get_domEvent: function () { return e; }, get_gridDataItem: function () { return it; }, get_item: function () { return it; }, set_cancel: function (v) { this.c = v; }, get_cancel: function () { return this.c; } };
      var r = $rad.call(f, g, args);
      if (args.c) return false;
      if (sel && e.type == 'click') { if (!multi) g.get_masterTableView().clearSelectedItems(); it.set_selected(!(multi && it.get_selected())); if (it.get_selected()) $rad.call(onsel, g, args); }
      if (pb && e.type == 'click') __doPostBack(uid, 'RowClick$' + tr.getAttribute('data-index'));
      return r;
    },
    item: function (tr, gid) {
      var h = document.getElementById(gid + '_sel'), i = tr.getAttribute('data-index');
      function list() { return h.value ? h.value.split(',') : []; }
      return { get_element: function () { return tr; }, get_itemIndexHierarchical: function () { return i; }, get_itemIndex: function () { return +i; },
        get_selected: function () { return list().indexOf(i) >= 0; },
        set_selected: function (v) { var l = list().filter(function (x) { return x != i; }); if (v) l.push(i); h.value = l.join(','); tr.className = tr.className.replace(/\s*rgSelectedRow/g, '') + (v ? ' rgSelectedRow' : ''); } };
    },
    grid: function (id, created) {
      var root = document.getElementById(id);
      function rows() { return Array.prototype.filter.call(root.querySelectorAll('tr[data-index]'), function (r) { return r.closest('div.RadGrid') == root; }); }
      var mtv = { get_dataItems: function () { return rows().map(function (r) { return $rad.item(r, id); }); },
        get_selectedItems: function () { return mtv.get_dataItems().filter(function (x) { return x.get_selected(); }); },
        clearSelectedItems: function () { mtv.get_dataItems().forEach(function (x) { x.set_selected(false); }); },
        selectItem: function (r) { r = typeof r == 'number' ? rows()[r] : r; if (r) $rad.item(r.get_element ? r.get_element() : r, id).set_selected(true); } };
      var g = $rad.reg(id, { get_element: function () { return root; }, get_masterTableView: function () { return mtv; }, MasterTableView: mtv, get_id: function () { return id; } });
      $rad.call(created, g, {});
    }
  };
  window.radopen = function (url, name) { var o = objs[name] || $rad.reg(name || 'rw' + (++z), new Win(name, url, 500, 300)); if (url) o.url = url; return o.show(); };
  window.GetRadWindowManager = function () { return { open: radopen, getWindowByName: function (n) { return objs[n]; }, radalert: radalert, radconfirm: radconfirm }; };
  if (!window.$find) window.$find = function (id) { return objs[id] || null; };
  if (!window.GetRadWindow) window.GetRadWindow = function () { return window.radWindow || (window.frameElement && window.frameElement.radWindow) || null; };
})();
