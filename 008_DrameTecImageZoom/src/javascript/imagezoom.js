// DrameTec ImageZoom client script (embedded resource), written from what ImageZoom.cs renders:
// the thumbnail <img id=ID> and, after it, the layers ID.loading, ID.background, ID.effectpanel,
// ID.effectimage and ID.zoompanel (holding ID.bigimage and the style's close and move buttons).
// A click on the thumbnail loads the big image and zooms it in (Zooming: grows from the
// thumbnail; Fading: fades in) over zoomTime ms in `frames` steps; a click on the big image, the
// background or the close button zooms it out again. The move button drags the panel.
// Handlers registered with registerEvent get the ImageZoom object; an OnBefore... handler that
// returns false cancels the action.

function ImageZoom(id, bigImageUrl, showLoading, backgroundOpacity, effect, styleFolder, position,
    relativeTop, relativeLeft, zoomTime, frames) {
    this.id = id;
    this.bigImageUrl = bigImageUrl;
    this.showLoading = showLoading == 1;
    this.backgroundOpacity = backgroundOpacity;
    this.effect = effect;
    this.position = position;
    this.relativeTop = relativeTop;
    this.relativeLeft = relativeLeft;
    this.zoomTime = zoomTime;
    this.frames = Math.max(1, frames);
    this.events = {};
    this.busy = false;
    var self = this;
    if (document.readyState == 'loading')
        document.addEventListener('DOMContentLoaded', function () { self.init(); });
    else
        this.init();
}

ImageZoom.prototype.el = function (part) {
    return document.getElementById(this.id + part);
};

ImageZoom.prototype.registerEvent = function (name, handler) {
    this.events[name] = handler;
};

ImageZoom.prototype.fire = function (name) {
    var h = this.events[name];
    return typeof h == 'function' ? h(this) : undefined;
};

// Runs the OnBefore<name> handler, then (unless it returned false) On<name> and the action.
ImageZoom.prototype.on = function (element, name, action) {
    var self = this;
    if (!element) return;
    element.addEventListener('click', function (e) {
        e.stopPropagation();
        if (self.busy || self.fire('OnBefore' + name) === false) return;
        self.fire('On' + name);
        action.call(self);
    });
};

ImageZoom.prototype.init = function () {
    this.image = this.el('');
    this.panel = this.el('.zoompanel');
    this.big = this.el('.bigimage');
    this.background = this.el('.background');
    this.effectImage = this.el('.effectimage');
    this.effectPanel = this.el('.effectpanel');
    this.loading = this.el('.loading');
    if (!this.image || !this.panel) return;
    this.image.style.cursor = 'pointer';
    this.on(this.image, 'ImageClick', this.zoomIn);
    this.on(this.big, 'BigImageClick', this.zoomOut);
    this.on(this.background, 'BackgroundClick', this.zoomOut);
    var close = this.panel.querySelector('.oizCloseButton');
    this.on(close, 'CloseButtonClick', this.zoomOut);
    var move = this.panel.querySelector('.oizMoveButton');
    if (move) this.draggable(move);
};

// Page rectangle of an element.
ImageZoom.prototype.rect = function (element) {
    var r = element.getBoundingClientRect();
    return { left: r.left + window.pageXOffset, top: r.top + window.pageYOffset, width: r.width, height: r.height };
};

// Places an absolutely positioned layer at a page rectangle (size is optional).
ImageZoom.prototype.place = function (element, r) {
    var p = element.offsetParent, dx = 0, dy = 0;
    if (p && p != document.body && p != document.documentElement) {
        var pr = this.rect(p);
        dx = pr.left; dy = pr.top;
    }
    element.style.position = 'absolute';
    element.style.left = Math.round(r.left - dx) + 'px';
    element.style.top = Math.round(r.top - dy) + 'px';
    if (r.width != null) {
        element.style.width = Math.round(r.width) + 'px';
        element.style.height = Math.round(r.height) + 'px';
    }
};

ImageZoom.prototype.zoomIn = function () {
    if (this.fire('OnBeforeZoomIn') === false) return;
    this.busy = true;
    var self = this;
    if (this.showLoading && this.loading) {
        var t = this.rect(this.image);
        this.loading.style.display = 'block';
        this.place(this.loading, { left: t.left + 4, top: t.top + 4 });
    }
    var loaded = function () {
        self.big.onload = null;
        if (self.loading) self.loading.style.display = 'none';
        self.show();
    };
    if (this.big.getAttribute('src') == this.bigImageUrl && this.big.complete) {
        loaded();
    } else {
        this.big.onload = loaded;
        this.big.onerror = function () { if (self.loading) self.loading.style.display = 'none'; self.busy = false; };
        this.big.src = this.bigImageUrl;
    }
};

// Where the panel goes: the screen's centre, the thumbnail's centre, or the thumbnail's corner
// moved by RelativeLeft and RelativeTop; never above or left of the visible page.
ImageZoom.prototype.target = function (width, height) {
    var t = this.rect(this.image), sx = window.pageXOffset, sy = window.pageYOffset, p;
    if (this.position == 'IMAGE_CENTER')
        p = { left: t.left + (t.width - width) / 2, top: t.top + (t.height - height) / 2 };
    else if (this.position == 'RELATIVE')
        p = { left: t.left + this.relativeLeft, top: t.top + this.relativeTop };
    else
        p = { left: sx + (document.documentElement.clientWidth - width) / 2, top: sy + (document.documentElement.clientHeight - height) / 2 };
    return { left: Math.max(sx, p.left), top: Math.max(sy, p.top) };
};

ImageZoom.prototype.show = function () {
    var self = this, panel = this.panel;
    // Measure the panel unseen, then work out the rectangle the big image will take.
    panel.style.visibility = 'hidden';
    panel.style.display = 'block';
    var p = this.target(panel.offsetWidth, panel.offsetHeight);
    this.place(panel, p);
    var b = this.rect(this.big);
    panel.style.display = 'none';
    panel.style.visibility = '';
    if (this.background && this.backgroundOpacity > 0) {
        this.background.style.opacity = this.backgroundOpacity / 100;
        this.background.style.display = 'block';
    }
    this.animate(this.rect(this.image), b, true, function () {
        panel.style.display = 'block';
        self.busy = false;
        self.fire('OnZoomIn');
    });
};

ImageZoom.prototype.zoomOut = function () {
    if (this.fire('OnBeforeZoomOut') === false) return;
    this.busy = true;
    var self = this, b = this.rect(this.big);
    this.panel.style.display = 'none';
    this.animate(b, this.rect(this.image), false, function () {
        if (self.background) self.background.style.display = 'none';
        self.busy = false;
        self.fire('OnZoomOut');
    });
};

// Moves the effect image (and the effect panel behind it) from one rectangle to the other, or
// fades it in or out over the big image's rectangle.
ImageZoom.prototype.animate = function (from, to, zoomingIn, done) {
    var img = this.effectImage, back = this.effectPanel, self = this;
    if (!img) { done(); return; }
    img.src = this.bigImageUrl;
    img.style.display = 'block';
    if (back) back.style.display = 'block';
    var fading = this.effect == 'Fading', step = 0, n = this.frames;
    var frame = function () {
        var k = step / n, r;
        if (fading) {
            r = zoomingIn ? to : from;
            img.style.opacity = zoomingIn ? k : 1 - k;
        } else {
            r = {
                left: from.left + (to.left - from.left) * k, top: from.top + (to.top - from.top) * k,
                width: from.width + (to.width - from.width) * k, height: from.height + (to.height - from.height) * k
            };
            img.style.opacity = 1;
        }
        self.place(img, r);
        if (back) self.place(back, r);
        if (step++ < n) {
            window.setTimeout(frame, self.zoomTime / n);
        } else {
            img.style.display = 'none';
            if (back) back.style.display = 'none';
            done();
        }
    };
    frame();
};

ImageZoom.prototype.draggable = function (handle) {
    var self = this;
    handle.addEventListener('mousedown', function (e) {
        e.preventDefault();
        var start = self.rect(self.panel), x = e.pageX, y = e.pageY;
        var move = function (m) { self.place(self.panel, { left: start.left + m.pageX - x, top: start.top + m.pageY - y }); };
        var up = function () {
            document.removeEventListener('mousemove', move);
            document.removeEventListener('mouseup', up);
        };
        document.addEventListener('mousemove', move);
        document.addEventListener('mouseup', up);
    });
};
