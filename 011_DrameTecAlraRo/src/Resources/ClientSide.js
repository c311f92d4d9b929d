// DrameTec SuperButton client script, embedded as DrameTec.AlraRo.Resources.obfus.ClientSide.js.
// A plain script of its own, written from what SuperButton.cs renders and calls: the button
// table#id whose inner div and table carry the state class (enabled, active or disabled), an
// optional <img>, and window.alraRo_start_<id>, which builds new alraRo(...) and is run again
// through alraRo.CheckInitialization when the mouse comes over the button.
// Hover and press set the classes "hover" and "pressed" (and the hover and pressed images). A
// click runs mouseClick; a button with a group becomes active and the other buttons of its group
// inactive (onActive, onUnActive); a submit button then runs Validate and, unless it answered
// false, sets its hidden field to "1" and posts the form back, so that the server raises Click
// and Command.

function alraRo(id, clientId, uniqueId, images, validate, mouseClick, groupName, onActive, onUnActive,
    isSubmit, disabled, active, width, height, rightText, onHover, causesValidation, validationGroup,
    postBackUrl, isAjax, inUpdatePanel, postBack, hiddenName) {
    this.id = id;
    this.images = images;
    this.validate = validate;
    this.mouseClick = mouseClick;
    this.groupName = groupName;
    this.onActive = onActive;
    this.onUnActive = onUnActive;
    this.isSubmit = isSubmit;
    this.disabled = disabled;
    this.active = active;
    this.postBack = postBack;
    this.hiddenName = hiddenName;
    this.table = document.getElementById(id);
    alraRo.buttons[id] = this;
    if (!this.table) return;
    this.boxes = [this.table.rows[0].cells[0].firstChild];
    this.boxes.push(this.boxes[0].firstChild);
    this.img = this.table.getElementsByTagName('img')[0];
    var self = this;
    this.table.addEventListener('mouseenter', function () { self.look('hover'); });
    this.table.addEventListener('mouseleave', function () { self.look(null); });
    this.table.addEventListener('mousedown', function () { self.look('pressed'); });
    this.table.addEventListener('mouseup', function () { self.look('hover'); });
    this.table.addEventListener('click', function (e) { self.click(e); });
    if (onHover) this.look('hover');
}

alraRo.buttons = {};

// Builds the button on the first hover when its start script has not run yet.
alraRo.CheckInitialization = function (id, element, start) {
    if (!alraRo.buttons[id] && typeof start == 'function') start(true);
};

alraRo.prototype.status = function () {
    return this.disabled ? 'disabled' : this.active ? 'active' : 'enabled';
};

// Shows the state (null: the button's own state): the class of the inner div and table, and the
// image of that state (images: normal, hover, pressed, disabled, active, text).
alraRo.prototype.look = function (state) {
    if (this.disabled) state = null;
    var cls = state || this.status();
    for (var i = 0; i < this.boxes.length; i++)
        if (this.boxes[i]) this.boxes[i].className = cls;
    if (!this.img) return;
    var k = { hover: 1, pressed: 2, disabled: 3, active: 4 }[cls], src = (k && this.images[k]) || this.images[0];
    if (src) this.img.src = src;
};

alraRo.prototype.setActive = function (value) {
    if (this.active == value) return;
    this.active = value;
    this.look(null);
    (value ? this.onActive : this.onUnActive).call(this, null);
};

alraRo.prototype.click = function (e) {
    if (this.disabled) return;
    this.mouseClick.call(this, e);
    if (this.groupName) {
        for (var id in alraRo.buttons) {
            var b = alraRo.buttons[id];
            if (b != this && b.groupName == this.groupName) b.setActive(false);
        }
        this.setActive(true);
    }
    if (!this.isSubmit || this.validate.call(this) === false) return;
    var field = document.getElementsByName(this.hiddenName)[0];
    if (field) field.value = '1';
    this.postBack();
};
