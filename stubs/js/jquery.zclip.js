/* Stand-in for an outside jQuery plugin.
   The jQuery plugin zclip as the pages call it ($(el).zclip({copy: text})): a click copies the text to the
   clipboard. No registry serves it, so this is only that call, written on the browser's clipboard API. */
(function ($) {
    $.fn.zclip = function (o) {
        return this.each(function () {
            $(this).click(function () {
                var text = typeof o.copy === 'function' ? o.copy.call(this) : o.copy;
                if (navigator.clipboard) { navigator.clipboard.writeText(text); return; }
                var $t = $('<textarea/>').val(text).appendTo('body').select();
                document.execCommand('copy');
                $t.remove();
            });
        });
    };
})(jQuery);
