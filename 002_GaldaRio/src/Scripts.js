// Script shared by the site's pages.

// Asks the user to confirm a delete; false stops it.
function GetConfirmDeleteRecord() {
    return confirm("Are you sure you want to delete this record?");
}
