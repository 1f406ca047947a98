// Stand-in for the outside date-picker script whose NewCal(id, format) the page calls on a
// click in a date box: it hands the work to jQuery UI's datepicker on that box, filling the day,
// month and year in the order the format asks ('ddmmyyyy' gives dd/mm/yyyy).
function NewCal(id, format) {
    var box = $('#' + id);
    if (!box.hasClass('hasDatepicker')) {
        box.datepicker({ dateFormat: format.toLowerCase().replace('yyyy', 'yy').replace(/(dd|mm)/g, '$1/') });
    }
    box.datepicker('show');
}
