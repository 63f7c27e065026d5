// Client script of Bellevia UltimatePanel: the functions that the server's markup calls.
// The server drops trailing empty arguments, so every argument may be missing.

// Each panel on a page loads this file again; what earlier panels registered stays.
var BelleviaPanels = window.BelleviaPanels || {};
var BelleviaGroups = window.BelleviaGroups || {};
var BelleviaItems = window.BelleviaItems || {};

function BelleviaArg(value) {
    return value === undefined || value === null ? '' : String(value);
}

function BelleviaElement(id) {
    return id ? document.getElementById(id) : null;
}

// Shows the image with the given path, or hides it when the path is empty.
function BelleviaSetImage(id, path) {
    var image = BelleviaElement(id);
    if (!image) return;
    if (path) image.src = path;
    image.style.visibility = path ? 'visible' : 'hidden';
}

// The next position from current toward target, at most increment away.
function BelleviaToward(current, target, increment) {
    return current < target ? Math.min(current + increment, target) : Math.max(current - increment, target);
}

function BelleviaPixels(value) {
    return /^\d+$/.test(value) ? value + 'px' : value;
}

// Sets up the panel.
function yyI8VzLq(panelId, autoScrollH, autoScrollV, autoScrollTimeout, smoothIncrement, smoothTimeout, groupsDivId, autoFillFrame, groupSlip, groupSlipIncrement, groupSlipTimeout, multiGroupOpen, groupSpacing, clientPersistence, layoutId, groupDrag, groupHeight, panelOverlay, showHideId, position, showTimeout, hideTimeout, panelSlipIncrement, panelSlipTimeout) {
    var panel = {
        id: panelId,
        groupsDivId: BelleviaArg(groupsDivId),
        autoFillFrame: BelleviaArg(autoFillFrame) === 'true',
        groupSlip: BelleviaArg(groupSlip) === 'true',
        groupSlipIncrement: parseInt(groupSlipIncrement, 10) || 20,
        groupSlipTimeout: parseInt(groupSlipTimeout, 10) || 2,
        multiGroupOpen: BelleviaArg(multiGroupOpen) === 'true',
        clientPersistence: BelleviaArg(clientPersistence) === 'true',
        layoutId: BelleviaArg(layoutId),
        showHideId: BelleviaArg(showHideId),
        position: BelleviaArg(position),
        showTimeout: parseInt(showTimeout, 10) || 0,
        hideTimeout: parseInt(hideTimeout, 10) || 0,
        panelSlipIncrement: parseInt(panelSlipIncrement, 10) || 0,
        panelSlipTimeout: parseInt(panelSlipTimeout, 10) || 0,
        groups: [],
        shown: false,
        timer: null,
        slipTimer: null
    };
    BelleviaPanels[panelId] = panel;
    var element = BelleviaElement(panelId);
    if (!element) return;
    if (BelleviaArg(panelOverlay) === 'true') {
        element.style.zIndex = 1000;
    }
    if (BelleviaArg(autoScrollH) === 'true' || BelleviaArg(autoScrollV) === 'true') {
        BelleviaAutoScroll(element, autoScrollH === 'true', autoScrollV === 'true',
            parseInt(autoScrollTimeout, 10) || 300, parseInt(smoothIncrement, 10) || 20, parseInt(smoothTimeout, 10) || 2);
    }
    if (panel.autoFillFrame) {
        window.addEventListener('resize', function () { BelleviaFillFrame(panel); });
        window.setTimeout(function () { BelleviaFillFrame(panel); }, 0);
    }
}

// The panel follows the page's scroll, moving smoothIncrement pixels every smoothTimeout ms.
function BelleviaAutoScroll(element, horizontal, vertical, timeout, increment, smoothTimeout) {
    var originLeft = parseInt(element.style.left, 10) || 0;
    var originTop = parseInt(element.style.top, 10) || 0;
    var moving = false;
    window.setInterval(function () {
        if (moving) return;
        moving = true;
        (function move() {
            var left = parseInt(element.style.left, 10) || 0;
            var top = parseInt(element.style.top, 10) || 0;
            var targetLeft = horizontal ? originLeft + window.pageXOffset : left;
            var targetTop = vertical ? originTop + window.pageYOffset : top;
            if (left === targetLeft && top === targetTop) {
                moving = false;
                return;
            }
            element.style.left = BelleviaToward(left, targetLeft, increment) + 'px';
            element.style.top = BelleviaToward(top, targetTop, increment) + 'px';
            window.setTimeout(move, smoothTimeout);
        })();
    }, timeout);
}

// The panel fills the window; the open groups share the height that the headers leave.
function BelleviaFillFrame(panel) {
    var element = BelleviaElement(panel.id);
    if (!element) return;
    var open = [];
    var i, group, body;
    for (i = 0; i < panel.groups.length; i++) {
        group = panel.groups[i];
        body = BelleviaElement(group.groupId);
        if (group.open && body) {
            body.style.height = '0px';
            open.push(body);
        }
    }
    element.style.height = window.innerHeight + 'px';
    var groups = BelleviaElement(panel.groupsDivId);
    var rest = window.innerHeight - (groups ? groups.offsetHeight : 0);
    for (i = 0; i < open.length; i++) {
        open[i].style.height = Math.max(0, Math.floor(rest / open.length)) + 'px';
    }
}

// Registers a group and puts it in its starting state.
function n74P882p(panelId, headerId, groupId, headerClass, headerOpenClass, imageId, image, imageOpen, leftIconId, leftIcon, leftIconOpen, rightIconId, rightIcon, rightIconOpen, startsOpen, groupHeight, adjustHeightOnItemClick, hideScrollBars, hotKey) {
    var panel = BelleviaPanels[panelId];
    var group = {
        panelId: panelId, headerId: headerId, groupId: groupId,
        headerClass: BelleviaArg(headerClass), headerOpenClass: BelleviaArg(headerOpenClass),
        imageId: BelleviaArg(imageId), image: BelleviaArg(image), imageOpen: BelleviaArg(imageOpen),
        leftIconId: BelleviaArg(leftIconId), leftIcon: BelleviaArg(leftIcon), leftIconOpen: BelleviaArg(leftIconOpen),
        rightIconId: BelleviaArg(rightIconId), rightIcon: BelleviaArg(rightIcon), rightIconOpen: BelleviaArg(rightIconOpen),
        groupHeight: BelleviaArg(groupHeight),
        adjustHeight: BelleviaArg(adjustHeightOnItemClick) === 'true',
        hotKey: BelleviaArg(hotKey),
        open: false
    };
    BelleviaGroups[headerId] = group;
    if (panel) panel.groups.push(group);
    var body = BelleviaElement(groupId);
    if (body && BelleviaArg(hideScrollBars) === 'true') {
        body.style.overflow = 'hidden';
        body.addEventListener('wheel', function (e) {
            body.scrollTop += e.deltaY;
            e.preventDefault();
        });
    }
    var open = BelleviaArg(startsOpen) === 'true';
    if (open && panel && !panel.multiGroupOpen) {
        for (var i = 0; i < panel.groups.length; i++) {
            if (panel.groups[i].open) open = false;
        }
    }
    BelleviaShowGroup(group, open, false);
}

// Sets a group's body, header class, image and icons for the open or closed state.
function BelleviaShowGroup(group, open, slip) {
    var panel = BelleviaPanels[group.panelId];
    var header = BelleviaElement(group.headerId);
    var headerRow = BelleviaElement(group.headerId + '_TR');
    var body = BelleviaElement(group.groupId);
    var headerClass = open ? group.headerOpenClass || group.headerClass : group.headerClass;
    group.open = open;
    if (header && headerClass) header.className = headerClass;
    if (headerRow && headerClass) headerRow.className = headerClass;
    BelleviaSetImage(group.imageId, open ? group.imageOpen : group.image);
    BelleviaSetImage(group.leftIconId, open ? group.leftIconOpen : group.leftIcon);
    BelleviaSetImage(group.rightIconId, open ? group.rightIconOpen : group.rightIcon);
    if (!body) return;
    if (slip && panel && panel.groupSlip) {
        BelleviaSlipGroup(panel, group, body, open);
    } else {
        body.style.display = open ? 'block' : 'none';
    }
}

// The body slips open or shut by groupSlipIncrement pixels every groupSlipTimeout ms.
function BelleviaSlipGroup(panel, group, body, open) {
    if (group.slipTimer) window.clearTimeout(group.slipTimer);
    var finalHeight = group.groupHeight ? BelleviaPixels(group.groupHeight) : '';
    var overflow = body.style.overflow;
    body.style.overflow = 'hidden';
    body.style.display = 'block';
    var target = 0;
    if (open) {
        body.style.height = finalHeight;
        target = body.offsetHeight;
        body.style.height = '0px';
    }
    var height = body.offsetHeight;
    (function step() {
        height = BelleviaToward(height, target, panel.groupSlipIncrement);
        body.style.height = height + 'px';
        if (height !== target) {
            group.slipTimer = window.setTimeout(step, panel.groupSlipTimeout);
            return;
        }
        group.slipTimer = null;
        body.style.height = finalHeight;
        body.style.overflow = overflow;
        if (!open) body.style.display = 'none';
        if (panel.autoFillFrame) BelleviaFillFrame(panel);
    })();
}

// Opens or closes a group.
function rxCjP936(panelId, headerId) {
    var panel = BelleviaPanels[panelId];
    var group = BelleviaGroups[headerId];
    if (!group) return;
    var open = !group.open;
    if (open && panel && !panel.multiGroupOpen) {
        for (var i = 0; i < panel.groups.length; i++) {
            if (panel.groups[i] !== group && panel.groups[i].open) BelleviaShowGroup(panel.groups[i], false, true);
        }
    }
    BelleviaShowGroup(group, open, true);
    if (panel && panel.autoFillFrame) BelleviaFillFrame(panel);
    if (panel && panel.clientPersistence) BelleviaSaveLayout(panel);
}

// Registers an item; subgroup headers also carry their subgroup DIV and its icons.
function h7cfp8v5(headerId, itemId, itemClass, overClass, leftIconId, leftIcon, leftIconOver, rightIconId, rightIcon, rightIconOver, subgroupId, leftIconOpen, leftIconClosed, rightIconOpen, rightIconClosed, hotKey, imageId, image, imageOver, aboveIconId, aboveIcon, aboveIconOver, belowIconId, belowIcon, belowIconOver) {
    BelleviaItems[itemId] = {
        headerId: headerId,
        itemClass: BelleviaArg(itemClass), overClass: BelleviaArg(overClass),
        images: [
            [BelleviaArg(leftIconId), BelleviaArg(leftIcon), BelleviaArg(leftIconOver)],
            [BelleviaArg(rightIconId), BelleviaArg(rightIcon), BelleviaArg(rightIconOver)],
            [BelleviaArg(imageId), BelleviaArg(image), BelleviaArg(imageOver)],
            [BelleviaArg(aboveIconId), BelleviaArg(aboveIcon), BelleviaArg(aboveIconOver)],
            [BelleviaArg(belowIconId), BelleviaArg(belowIcon), BelleviaArg(belowIconOver)]
        ],
        leftIconId: BelleviaArg(leftIconId), rightIconId: BelleviaArg(rightIconId),
        leftIconOpen: BelleviaArg(leftIconOpen), leftIconClosed: BelleviaArg(leftIconClosed),
        rightIconOpen: BelleviaArg(rightIconOpen), rightIconClosed: BelleviaArg(rightIconClosed),
        hotKey: BelleviaArg(hotKey)
    };
}

// Sets an item's over class and over images, or its normal ones; an empty over class or path
// keeps the normal one.
function BelleviaHover(itemId, over) {
    var item = BelleviaItems[itemId];
    var element = BelleviaElement(itemId);
    if (!item || !element) return;
    if (item.overClass) element.className = over ? item.overClass : item.itemClass;
    for (var i = 0; i < item.images.length; i++) {
        if (item.images[i][2]) BelleviaSetImage(item.images[i][0], item.images[i][over ? 2 : 1]);
    }
}

// Hover on.
function u36r2G4X(itemId) {
    BelleviaHover(itemId, true);
}

// Hover off.
function a5vxi5n2(itemId) {
    BelleviaHover(itemId, false);
}

// Shows or hides a subgroup and sets its open or closed icons.
function CoXZkop3(itemId) {
    var item = BelleviaItems[itemId];
    var subgroup = BelleviaElement(itemId + 'S');
    if (!subgroup) return;
    var open = subgroup.style.display === 'none';
    subgroup.style.display = open ? 'block' : 'none';
    if (item) {
        BelleviaSetImage(item.leftIconId, open ? item.leftIconOpen : item.leftIconClosed);
        BelleviaSetImage(item.rightIconId, open ? item.rightIconOpen : item.rightIconClosed);
        var group = BelleviaGroups[item.headerId];
        var body = group && BelleviaElement(group.groupId);
        if (group && group.adjustHeight && body) body.style.height = 'auto';
    }
}

// Show/hide: the panel's left position when shown or hidden, at its window edge. What the panel
// draws (its table of groups and tab) may be wider than its DIV: hidden leaves only the tab in
// view, shown puts all of it inside the window. The server writes both whenever it sends the
// tab's id (show/hide is never on with AutoFillFrame).
function BelleviaEdges(panel, element) {
    var left = parseInt(element.style.left, 10) || 0;
    var drawn = element.getElementsByTagName('table')[0].getBoundingClientRect();
    var tab = BelleviaElement(panel.showHideId).getBoundingClientRect();
    if (panel.position === 'r') {
        return { shown: left + document.documentElement.clientWidth - drawn.right, hidden: left + document.documentElement.clientWidth - tab.right };
    }
    return { shown: left - drawn.left, hidden: left - tab.left };
}

function BelleviaMovePanel(panelId, show) {
    var panel = BelleviaPanels[panelId];
    var element = BelleviaElement(panelId);
    if (!panel || !panel.showHideId || !element) return;
    if (panel.slipTimer) window.clearTimeout(panel.slipTimer);
    panel.shown = show;
    var edges = BelleviaEdges(panel, element);
    var target = Math.round(show ? edges.shown : edges.hidden);
    if (!panel.panelSlipIncrement) {
        element.style.left = target + 'px';
        return;
    }
    (function step() {
        var left = parseInt(element.style.left, 10) || 0;
        left = BelleviaToward(left, target, panel.panelSlipIncrement);
        element.style.left = left + 'px';

        if (left !== target) panel.slipTimer = window.setTimeout(step, panel.panelSlipTimeout);
    })();
}

// Puts a show/hide panel at its window edge with only its tab showing.
function PakMxbc7(panelId) {
    var panel = BelleviaPanels[panelId];
    var element = BelleviaElement(panelId);
    if (!panel || !panel.showHideId || !element) return;
    var edges = BelleviaEdges(panel, element);
    element.style.left = Math.round(edges.hidden) + 'px';
    panel.shown = false;
}

// Shows the panel after showTimeout ms.
function Qcloy2e8(panelId) {
    var panel = BelleviaPanels[panelId];
    if (!panel) return;
    window.clearTimeout(panel.timer);
    panel.timer = window.setTimeout(function () { BelleviaMovePanel(panelId, true); }, panel.showTimeout);
}

// Hides the panel after hideTimeout ms.
function KwfItwy6(panelId) {
    var panel = BelleviaPanels[panelId];
    if (!panel) return;
    window.clearTimeout(panel.timer);
    panel.timer = window.setTimeout(function () { BelleviaMovePanel(panelId, false); }, panel.hideTimeout);
}

// Shows or hides the panel at once.
function OajMxac7(panelId) {
    var panel = BelleviaPanels[panelId];
    if (!panel) return;
    window.clearTimeout(panel.timer);
    BelleviaMovePanel(panelId, !panel.shown);
}

// Sets the show/hide tab's class and image.
function RYc5pYff(elementId, className, imageId, image) {
    var element = BelleviaElement(elementId);
    if (element && className) element.className = className;
    if (image) BelleviaSetImage(imageId, image);

}

// Alt with a group's or item's hot key acts as a click on it; a group header with GroupDrag
// carries its click on a cell inside it.
function v47s344Y(e) {
    e = e || window.event;
    if (!e || !e.altKey) return;
    var key = (e.key && e.key.length === 1 ? e.key : String.fromCharCode(e.keyCode)).toLowerCase();
    var id, header;
    for (id in BelleviaGroups) {
        header = BelleviaElement(id);
        if (BelleviaGroups[id].hotKey.toLowerCase() === key && header) {
            header = header.getAttribute('onclick') ? header : header.querySelector('[onclick]');
            if (header) header.click();
            return false;
        }
    }
    for (id in BelleviaItems) {
        if (BelleviaItems[id].hotKey.toLowerCase() === key && BelleviaElement(id)) {
            BelleviaElement(id).click();
            return false;
        }
    }
}

// Drags a group header and drops the group (header, body and spacer) at its new place.
function X9hkv9k6(panelId, headerId) {
    var e = window.event;
    var panel = BelleviaPanels[panelId];
    var header = BelleviaElement(headerId);
    var container = panel && BelleviaElement(panel.groupsDivId);
    if (!e || !header || !container) return;
    var startY = e.clientY;
    function move(ev) {
        header.style.top = (ev.clientY - startY) + 'px';
    }
    function drop(ev) {
        document.removeEventListener('mousemove', move);
        document.removeEventListener('mouseup', drop);
        header.style.top = '0px';
        if (ev.clientY === startY) return;
        var order = [];
        var i, rect;
        for (i = 0; i < container.children.length; i++) {
            var group = BelleviaGroups[container.children[i].id];
            if (group && group.headerId !== headerId) order.push(group);
        }
        var index = 0;
        for (i = 0; i < order.length; i++) {
            rect = BelleviaElement(order[i].headerId).getBoundingClientRect();
            if (rect.top + rect.height / 2 < ev.clientY) index = i + 1;
        }
        order.splice(index, 0, BelleviaGroups[headerId]);
        var spacers = [];
        for (i = 0; i < container.children.length; i++) {
            var child = container.children[i];
            if (!BelleviaGroups[child.id] && !BelleviaGroupOfBody(child.id)) spacers.push(child);
        }
        for (i = 0; i < order.length; i++) {
            container.appendChild(BelleviaElement(order[i].headerId));
            container.appendChild(BelleviaElement(order[i].groupId));
            if (i < order.length - 1 && spacers.length) container.appendChild(spacers.shift());
        }
        while (spacers.length) container.appendChild(spacers.shift());
    }
    document.addEventListener('mousemove', move);
    document.addEventListener('mouseup', drop);
}

function BelleviaGroupOfBody(id) {
    for (var headerId in BelleviaGroups) {
        if (BelleviaGroups[headerId].groupId === id) return BelleviaGroups[headerId];
    }
    return null;
}

// Saves which groups are open under layoutId (localStorage stands in for Internet Explorer's userData).
function BelleviaSaveLayout(panel) {
    if (!panel.layoutId || !window.localStorage) return;
    var open = [];
    for (var i = 0; i < panel.groups.length; i++) {
        open.push(panel.groups[i].headerId + '=' + (panel.groups[i].open ? 1 : 0));
    }
    window.localStorage.setItem(panel.layoutId, open.join(','));
}

// Restores the open and closed groups saved under layoutId.
function Z2jmx2m7(panelId) {
    var panel = BelleviaPanels[panelId];
    if (!panel || !panel.layoutId || !window.localStorage) return;
    var saved = window.localStorage.getItem(panel.layoutId);
    if (!saved) return;
    var states = saved.split(',');
    for (var i = 0; i < states.length; i++) {
        var pair = states[i].split('=');
        var group = BelleviaGroups[pair[0]];
        if (group && group.panelId === panelId) BelleviaShowGroup(group, pair[1] === '1', false);
    }
}

// Sets a marquee's scroll amount.
function VGQSDhIy(marqueeId, scrollAmount) {
    var marquee = BelleviaElement(marqueeId);
    if (marquee) marquee.scrollAmount = scrollAmount;
}
