// Script shared by the site's pages.

// Asks the user to confirm a delete; false stops it.
function GetConfirmDeleteRecord() {
    return confirm("Are you sure you want to delete this record?");
}

// Opens the user lookup for the box sControl; with bBindGrid 1 the lookup also reloads the grid.
function OpenSecurityUserLookup(sControl, bBindGrid) {
    window.open("SecurityUserLookup.aspx?Control=" + sControl + "&BindGrid=" + bBindGrid, "SecurityUserLookup", "width=450,height=400,scrollbars=yes");
}

// Called by the lookup window: writes the chosen user into the opener's box and, when asked,
// ticks the opener's chkBindGrid and submits its form.
function ChooseSecurityUser(sControl, sValue, bBindGrid) {
    var oForm = window.opener.document.forms[0];
    oForm.elements[sControl].value = sValue;
    if (bBindGrid == 1) {
        oForm.elements["chkBindGrid"].checked = true;
        oForm.submit();
    }
    window.close();
}

// Shows the characters left in the message (160 at most) beside its label while the box has focus.
var nSMSMessageTimer = null;
function SMSMessageCountDown() {
    if (nSMSMessageTimer != null) return;
    nSMSMessageTimer = setInterval(function () {
        var oMessage = document.forms[0].elements["txtMessage"];
        if (oMessage.value.length > 160) oMessage.value = oMessage.value.substring(0, 160);
        document.getElementById("lblMessage").innerHTML = "Message (" + (160 - oMessage.value.length) + " characters left)";
    }, 200);
}

// Stops a key that would break the gateway's query string (& # % + ? and quotes).
function isCharIllegal() {
    var oEvent = window.event;
    if ("&#%+?'\"".indexOf(String.fromCharCode(oEvent.keyCode || oEvent.which)) >= 0) oEvent.preventDefault();
}

// Stops the apostrophe.
function isApostrophe() {
    var oEvent = window.event;
    if (String.fromCharCode(oEvent.keyCode || oEvent.which) == "'") oEvent.preventDefault();
}
