// DrameTec EasyMenu Pro client script (embedded resource).
// EasyMenu renders each menu as <div id=ID attachTo=...> holding a table of item cells
// (emType = item type, nohide, selected), then calls new ob_EasyMenu(...) for it.
// A menu with ShowEvent 'Always' is shown in place; any other menu is a pop-up that opens on a
// right click on one of its targets (an element id, or 'document'), or, when its target is an
// item of another menu, beside that item when the mouse is over it. A click outside every open
// menu, or on an item that hides the menu, closes the pop-ups.
// The events list and the tree-node argument are accepted and not used.

var ob_em_registry = ob_em_registry || {};

function ob_EasyMenu(id, attachTo, useIcons, iconsLeft, offsetH, offsetV, classes, align, menuCorner,
    elementCorner, showEvent, zIndex, isAsync, isAjaxPageAsync, styleTitle, vertical, iconsFolder,
    events, uniqueId, selectTreeNode) {
    this.id = id;
    this.div = document.getElementById(id);
    this.attachTo = attachTo;
    this.offsetH = offsetH;
    this.offsetV = offsetV;
    this.classes = classes;
    this.align = align;
    this.menuCorner = menuCorner || 'TopLeft';
    this.elementCorner = elementCorner || 'TopRight';
    this.popup = showEvent != 'Always';
    this.opener = null;
    if (zIndex > 0) this.div.style.zIndex = zIndex;
    ob_em_registry[id] = this;
    ob_em_enableStyle(styleTitle);
    ob_em_bindDocument();
    this.wireItems();
    if (!this.popup) {
        this.div.style.display = 'block';
        return;
    }
    var menu = this;
    this.bindTargets();
    if (document.readyState == 'loading')
        document.addEventListener('DOMContentLoaded', function () { menu.bindTargets(); });
}

// Several style folders are written as alternate stylesheets titled ob_em_style_N; turn on this
// menu's one.
function ob_em_enableStyle(title) {
    if (!title) return;
    var links = document.getElementsByTagName('link');
    for (var i = 0; i < links.length; i++)
        if (links[i].title == title) {
            links[i].disabled = true;
            links[i].disabled = false;
        }
}

function ob_em_bindDocument() {
    if (window.ob_em_documentBound) return;
    window.ob_em_documentBound = true;
    document.addEventListener('mousedown', function (e) {
        if (!ob_em_menuOf(e.target)) ob_em_hideAll();
    });
}

// The menu whose div holds the element, or null.
function ob_em_menuOf(el) {
    for (; el; el = el.parentNode)
        if (el.id && ob_em_registry[el.id] && ob_em_registry[el.id].div == el) return ob_em_registry[el.id];
    return null;
}

function ob_em_hideAll() {
    for (var id in ob_em_registry)
        if (ob_em_registry[id].popup) ob_em_registry[id].hide();
}

ob_EasyMenu.prototype.bindTargets = function () {
    for (var i = 0; i < this.attachTo.length; i++) {
        var targetId = this.attachTo[i];
        var el = targetId == 'document' ? document : document.getElementById(targetId);
        // Items of other menus open their submenu on hover (see hover below).
        if (!el || (el != document && el.getAttribute('emType'))) continue;
        var flag = 'ob_em_bound_' + this.id;
        if (el[flag]) continue;
        el[flag] = true;
        (function (menuId, target) {
            target.addEventListener('contextmenu', function (e) {
                var menu = ob_em_registry[menuId];
                e.preventDefault();
                e.stopPropagation();
                ob_em_hideAll();
                menu.showAt(target == document ? null : target, e);
            });
        })(this.id, el);
    }
};

ob_EasyMenu.prototype.isAttachedTo = function (id) {
    for (var i = 0; i < this.attachTo.length; i++)
        if (this.attachTo[i] == id) return true;
    return false;
};

ob_EasyMenu.prototype.wireItems = function () {
    var menu = this;
    var cells = this.div.getElementsByTagName('td');
    for (var i = 0; i < cells.length; i++) {
        var td = cells[i];
        if (td.getAttribute('nohide') == null) continue;
        (function (td) {
            td.addEventListener('mouseover', function () { menu.hover(td, true); });
            td.addEventListener('mouseout', function () { menu.hover(td, false); });
            td.addEventListener('click', function () {
                if (td.getAttribute('nohide') != 'true' && td.getAttribute('disabled') != 'true') ob_em_hideAll();
            });
        })(td);
    }
};

// Swaps the item's classes between normal and Over, and opens the submenu attached to it.
ob_EasyMenu.prototype.hover = function (td, over) {
    if (over) {
        this.hideSubmenus(td);
        for (var id in ob_em_registry) {
            var sub = ob_em_registry[id];
            if (sub != this && sub.popup && td.id && sub.isAttachedTo(td.id) && sub.div.style.display == 'none') {
                sub.opener = td;
                sub.parentMenu = this;
                sub.showAt(td, null);
            }
        }
    }
    if (td.getAttribute('selected') == 'true' || td.getAttribute('disabled') == 'true') return;
    var c = this.classes[td.getAttribute('emType')] || this.classes['ItemBase'];
    if (!c) return;
    var k = over ? 1 : 0;
    td.className = c.item[k];
    var inner = td.getElementsByTagName('td');
    for (var i = 0; i < inner.length; i++) {
        var t = inner[i].getAttribute('emType');
        if (t == 'm') {
            if (inner[i].firstChild) inner[i].firstChild.className = c.m[k];
        } else if (c[t]) {
            inner[i].className = c[t][k];
        }
    }
};

ob_EasyMenu.prototype.hideSubmenus = function (except) {
    for (var id in ob_em_registry) {
        var sub = ob_em_registry[id];
        if (sub.parentMenu == this && sub.opener != except) sub.hide();
    }
};

ob_EasyMenu.prototype.hide = function () {
    this.div.style.display = 'none';
    this.hideSubmenus(null);
    this.parentMenu = null;
    this.opener = null;
};

// Opens the menu at the cursor, or with its menuCorner on the target's elementCorner.
ob_EasyMenu.prototype.showAt = function (target, e) {
    var d = this.div;
    d.style.display = 'block';
    var sx = window.pageXOffset, sy = window.pageYOffset, x, y;
    if (target && (this.align != 'Cursor' || !e)) {
        var r = target.getBoundingClientRect();
        x = (this.elementCorner.indexOf('Right') >= 0 ? r.right : r.left) + sx;
        y = (this.elementCorner.indexOf('Bottom') == 0 ? r.bottom : r.top) + sy;
        if (this.menuCorner.indexOf('Right') >= 0) x -= d.offsetWidth;
        if (this.menuCorner.indexOf('Bottom') == 0) y -= d.offsetHeight;
    } else {
        x = e.pageX;
        y = e.pageY;
    }
    var p = d.offsetParent;
    if (p && p != document.body && p != document.documentElement) {
        var pr = p.getBoundingClientRect();
        x -= pr.left + sx;
        y -= pr.top + sy;
    }
    d.style.left = (x + this.offsetH) + 'px';
    d.style.top = (y + this.offsetV) + 'px';
};
