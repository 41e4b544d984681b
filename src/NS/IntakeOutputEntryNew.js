// The intake/output chart's script: the numeric filter, messages, the footer's item pickers and totals,
// the header's totals and the switch to the previous entries. The server calls CalcInOut() and
// ResetRepeater() after every postback, full or partial.

function numDotOnly(e) {
    var code = e.which || e.keyCode;
    if (code === 46) {
        return (e.target || e.srcElement).value.indexOf('.') < 0;
    }
    return code < 32 || (code >= 48 && code <= 57);
}

function ShowError(title, message) {
    $('<div></div>').html(message).dialog({
        title: title,
        modal: true,
        buttons: { OK: function () { $(this).dialog('close'); } },
        close: function () { $(this).remove(); }
    });
}

// the header's disabled boxes show the totals that the server put into the hidden inputs beside them
function CalcInOut() {
    $('#EntryDiv input[type=hidden][id*=_ctl00_hdn]').each(function () {
        $('#' + this.id.replace('_hdn', '_txt')).val(this.value);
    });
}

function footerInput(id) {
    return $('#EntryDiv [id$=_' + id + ']');
}

function footerValue(id) {
    return Number(footerInput(id).val()) || 0;
}

// the footer's totals, as the server computes them for saved rows
function CalcFooterTotals() {
    var intake = footerValue('txtFooterFirstInValue') + footerValue('txtFooterSecondInValue');
    var output = footerValue('txtFooterFirstOutValue') + footerValue('txtFooterSecondOutValueRyans') +
        footerValue('txtFooterSecondOutValueOther') + footerValue('txtFooterThirdOutValue');
    footerInput('txtFooterThirdInValue').val(Math.round(intake * 100) / 100);
    footerInput('txtFooterOutTotalValue').val(Math.round(output * 100) / 100);
    footerInput('txtFooterBalanceValue').val(Math.round((intake + footerValue('txtFooterBladderIrrsTotalValue') - output) * 100) / 100);
}

// readies the freshly rendered footer: its totals are posted with the row (read-only, not disabled),
// and each item picker offers the items of its column's category and puts the picked item's code beside it
function ResetRepeater() {
    footerInput('txtFooterThirdInValue').add(footerInput('txtFooterOutTotalValue')).add(footerInput('txtFooterBalanceValue'))
        .prop('disabled', false).prop('readOnly', true);
    $('#EntryDiv input.clsDictList').each(function () {
        var category = this.id.split('_txtFooter')[1];
        var code = $('#' + this.id.replace('_txtFooter', '_hdnFooter'));
        $(this).autocomplete({
            minLength: 1,
            source: function (request, response) {
                $.ajax({
                    type: 'POST',
                    url: location.pathname + '/GetIntakeOutputItems',
                    contentType: 'application/json; charset=utf-8',
                    dataType: 'json',
                    data: JSON.stringify({ categKey: $('#EntryDiv [id$=_hdn' + category + ']').val(), search: request.term })
                }).done(function (result) { response(result.d); }).fail(function () { response([]); });
            },
            select: function (event, ui) { code.val(ui.item.code); },
            change: function (event, ui) { if (!ui.item) { code.val(''); } }
        });
    });
}

function DisplayPreviousEntryView() {
    $('#EntryDiv, #ListHistory').toggle();
}

$(document).on('input', '#EntryDiv input.CalcTotal', CalcFooterTotals);
$(document).on('click', '#CloseButton', function () { window.close(); });
