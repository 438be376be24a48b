// LanroRex: functions the schedule fields (ScheduleEditorField, ScheduleWorkflow) call from the page.

// The Edit button of a schedule: asks for the start date and writes it into the schedule's
// hidden field sched_start_on_ref_<type> as yyyyMMdd, as the server reads it (posted back with
// the form), and as typed into its display.
// dayFirst is "Y" when dates are written day first (dd/mm/yyyy), else "N" (mm/dd/yyyy).
function openDateEditorWindow(schedTypeId, mode, dayFirst) {
    var field = document.getElementById('sched_start_on_ref_' + schedTypeId);
    var display = document.getElementById('sched_display_' + schedTypeId);
    var format = (dayFirst == 'Y') ? 'dd/mm/yyyy' : 'mm/dd/yyyy';
    var current = field ? field.value.replace(/^(\d{4})(\d\d)(\d\d)$/, (dayFirst == 'Y') ? '$3/$2/$1' : '$2/$3/$1') : '';
    var entered = window.prompt('Start date (' + format + ')', current);
    if (entered == null) {
        return;
    }
    if (entered != '' && !/^\d{1,2}\/\d{1,2}\/\d{4}$/.test(entered)) {
        window.alert('Please enter the date as ' + format + '.');
        return;
    }
    if (field) {
        var parts = entered.split('/');
        field.value = (entered == '') ? '' : parts[2] + ('0' + parts[(dayFirst == 'Y') ? 1 : 0]).slice(-2) + ('0' + parts[(dayFirst == 'Y') ? 0 : 1]).slice(-2);
    }
    if (display) {
        display.innerHTML = (entered == '') ? 'Not Specified' : entered;
    }
}
