// DrameTec Show client script (embedded resource), written from what Show.cs renders: the holder
// div#ID (hidden until this script shows it), the panels div#ID_0 ... ID_(count-1) (image panels
// are empty divs with imagepath, imagetitle, imagewidth and imageheight attributes, built here),
// the changer's buttons that call ID.PauseShow(), PlayShow(), MoveBackward(), MoveForward() and
// MoveToPanel(n) (n counts from 1), and the number cells ID_panelnumber_i.
// Timing: a "Show" moves to the next panel every timeBetweenPanels ms (the first time after
// startTimeDelay, or timeBetweenPanels when it is -1); a "Manual" show moves only on the changer.
// Fading raises the new panel's opacity by fadingStep percent a tick, taking fadingSpeed ms in
// all; scrolling moves it scrollingStep pixels a tick, scrollingSpeed ticks a second (QuickScroll
// four times as far a tick). The events are the names of global functions, called with
// (show, fromIndex, toIndex) when a change starts and ends.

function obout_Show(id, count, width, height, showType, timeBetweenPanels, startTimeDelay, transitionType,
    scrollDirection, fixedScrolling, stopScrolling, stopFading, imagesFitAvailableSize, refreshOnLoad,
    fadeFirstPanel, changerPosition, fadingSpeed, fadingStep, scrollingSpeed, scrollingStep, selectedPanel,
    cssClasses, events, isAjax) {
    this.id = id;
    this.count = count;
    this.auto = showType == 'Show';
    this.timeBetweenPanels = timeBetweenPanels;
    this.startTimeDelay = startTimeDelay < 0 ? timeBetweenPanels : startTimeDelay;
    this.transitionType = transitionType;
    this.scrollDirection = scrollDirection;
    this.fixedScrolling = fixedScrolling;
    this.stopOnHover = (stopScrolling && transitionType.indexOf('Scroll') >= 0) || (stopFading && transitionType == 'Fading');
    this.imagesFit = imagesFitAvailableSize;
    this.refreshOnLoad = refreshOnLoad;
    this.fadeFirstPanel = fadeFirstPanel;
    this.fadingSpeed = fadingSpeed;
    this.fadingStep = Math.max(1, fadingStep);
    this.scrollingSpeed = Math.max(1, scrollingSpeed);
    this.scrollingStep = Math.max(1, scrollingStep) * (transitionType == 'QuickScroll' ? 4 : 1);
    this.current = Math.min(Math.max(0, selectedPanel), Math.max(0, count - 1));
    this.css = cssClasses;
    this.events = events;
    this.playing = this.auto;
    this.hovered = false;
    this.moving = false;
    this.timer = null;
    var self = this;
    if (document.readyState == 'loading')
        document.addEventListener('DOMContentLoaded', function () { self.init(); });
    else
        window.setTimeout(function () { self.init(); }, 0);
}

obout_Show.prototype.panel = function (i) {
    return document.getElementById(this.id + '_' + i);
};

obout_Show.prototype.init = function () {
    var holder = document.getElementById(this.id), self = this;
    if (!holder) return;
    for (var i = 0; i < this.count; i++) {
        var p = this.panel(i);
        if (!p) continue;
        var path = p.getAttribute('imagepath');
        if (path && !p.firstChild) {
            var img = document.createElement('img');
            img.src = path;
            img.alt = img.title = p.getAttribute('imagetitle') || '';
            img.style.display = 'block';
            if (this.imagesFit) {
                img.style.width = '100%';
                img.style.height = '100%';
            } else {
                if (p.getAttribute('imagewidth')) img.style.width = p.getAttribute('imagewidth');
                if (p.getAttribute('imageheight')) img.style.height = p.getAttribute('imageheight');
            }
            p.appendChild(img);
        }
        p.style.left = p.style.top = '0px';
        p.style.display = i == this.current ? 'block' : 'none';
    }
    holder.style.display = 'block';
    if (this.stopOnHover) {
        holder.addEventListener('mouseenter', function () { self.hovered = true; });
        holder.addEventListener('mouseleave', function () { self.hovered = false; });
    }
    this.markNumbers();
    var first = this.panel(this.current);
    if (first && this.fadeFirstPanel) this.fade(first, function () { });
    if (this.playing) this.schedule(this.startTimeDelay);
};

obout_Show.prototype.schedule = function (delay) {
    var self = this;
    window.clearTimeout(this.timer);
    this.timer = window.setTimeout(function () {
        if (!self.playing) return;
        if (self.hovered || self.moving) self.schedule(self.timeBetweenPanels);
        else self.go((self.current + 1) % self.count, true);
    }, delay);
};

obout_Show.prototype.markNumbers = function () {
    var self = this;
    for (var i = 0; i < this.count; i++) {
        var cell = document.getElementById(this.id + '_panelnumber_' + i);
        if (!cell) continue;
        cell.className = i == this.current ? this.css.CSSShowChangerNumberSelected : this.css.CSSShowChangerNumber;
        if (!cell.obShowBound) {
            cell.obShowBound = true;
            (function (c, n) {
                c.addEventListener('mouseover', function () { if (n != self.current) c.className = self.css.CSSShowChangerNumberOver; });
                c.addEventListener('mouseout', function () { self.markNumbers(); });
            })(cell, i);
        }
    }
};

obout_Show.prototype.fire = function (name, from, to) {
    var f = window[this.events[name]];
    if (typeof f == 'function') f(this, from, to);
};

// Shows panel `to` in place of the current one with the show's transition.
obout_Show.prototype.go = function (to, forward) {
    if (this.count == 0 || to == this.current || this.moving) {
        if (this.playing) this.schedule(this.timeBetweenPanels);
        return;
    }
    var from = this.current, oldPanel = this.panel(from), newPanel = this.panel(to), self = this;
    this.moving = true;
    this.fire('OnPanelChangeStartEvent', from, to);
    this.current = to;
    this.markNumbers();
    if (this.refreshOnLoad) {
        var frame = document.getElementById('iframe_' + this.id + '_' + to);
        if (frame) frame.src = frame.src;
    }
    var done = function () {
        if (oldPanel) oldPanel.style.display = 'none';
        self.moving = false;
        self.fire('OnPanelChangeEndEvent', from, to);
        if (self.playing) self.schedule(self.timeBetweenPanels);
    };
    if (!newPanel) { done(); return; }
    newPanel.style.zIndex = 2;
    if (oldPanel) oldPanel.style.zIndex = 1;
    if (this.transitionType == 'Fading') this.fade(newPanel, done);
    else if (this.transitionType.indexOf('Scroll') >= 0) this.scroll(newPanel, oldPanel, forward || this.fixedScrolling, done);
    else { newPanel.style.display = 'block'; done(); }
};

obout_Show.prototype.fade = function (p, done) {
    var level = 0, step = this.fadingStep, tick = this.fadingSpeed * step / 100;
    p.style.opacity = 0;
    p.style.display = 'block';
    var next = function () {
        level = Math.min(100, level + step);
        p.style.opacity = level / 100;
        if (level < 100) window.setTimeout(next, tick);
        else { p.style.opacity = ''; done(); }
    };
    next();
};

// The new panel slides in from the side opposite scrollDirection (backwards: from the other side)
// and pushes the old one out.
obout_Show.prototype.scroll = function (p, old, forward, done) {
    var d = this.scrollDirection, horizontal = d == 'Left' || d == 'Right';
    var size = horizontal ? p.parentNode.offsetWidth : p.parentNode.offsetHeight;
    var sign = (d == 'Left' || d == 'Top') ? 1 : -1;
    if (!forward) sign = -sign;
    var prop = horizontal ? 'left' : 'top', offset = size, step = this.scrollingStep, tick = 1000 / this.scrollingSpeed;
    p.style.display = 'block';
    var place = function () {
        p.style[prop] = sign * offset + 'px';
        if (old) old.style[prop] = sign * (offset - size) + 'px';
    };
    place();
    var next = function () {
        offset = Math.max(0, offset - step);
        place();
        if (offset > 0) window.setTimeout(next, tick);
        else {
            if (old) old.style[prop] = '0px';
            done();
        }
    };
    window.setTimeout(next, tick);
};

obout_Show.prototype.MoveForward = function () {
    this.go((this.current + 1) % this.count, true);
};

obout_Show.prototype.MoveBackward = function () {
    this.go((this.current + this.count - 1) % this.count, false);
};

obout_Show.prototype.MoveToPanel = function (n) {
    this.go(n - 1, n - 1 > this.current);
};

obout_Show.prototype.toggleButtons = function () {
    var pause = document.getElementById(this.id + '_autoplaypause'), start = document.getElementById(this.id + '_autoplaystart');
    if (pause) pause.style.display = this.playing ? '' : 'none';
    if (start) start.style.display = this.playing ? 'none' : '';
};

obout_Show.prototype.PauseShow = function () {
    this.playing = false;
    window.clearTimeout(this.timer);
    this.toggleButtons();
};

obout_Show.prototype.PlayShow = function () {
    this.playing = true;
    this.toggleButtons();
    this.schedule(this.timeBetweenPanels);
};
