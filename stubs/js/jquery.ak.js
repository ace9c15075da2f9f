/* Stand-in for an outside jQuery plugin.
   The jQuery plugins the pages call (ak_InputFilter, ak_FixObjScroll, ak_ImageTitleHover); no registry serves
   this file, so it holds only these three, written from their callers. */
(function ($) {
    // Codes of HelpersBrileVia.JQueryAK.CharType: the characters each input type lets through.
    var allowed = {
        0: /[0-9]/, 1: /[0-9.,\-]/, 11: /[A-Za-z0-9]/, 13: /[A-Za-z0-9 _\-.,;:!?@#$%&*+=()\/]/,
        21: /[A-Za-z0-9_\-.@]/, 22: /[A-Za-z0-9_\-.@+]/, 31: /[0-9+\-() \/]/
    };
    $.fn.ak_InputFilter = function (type) {
        var re = allowed[type] || /./;
        return this.each(function () {
            $(this).on('keypress', function (e) {
                if (e.ctrlKey || e.altKey || e.which < 32) return true;
                return re.test(String.fromCharCode(e.which));
            }).on('input paste change', function () {
                var v = this.value, kept = '';
                for (var i = 0; i < v.length; i++) if (re.test(v.charAt(i))) kept += v.charAt(i);
                if (kept !== v) this.value = kept;
            });
        });
    };
    // Keeps the object at the top of the window once the page scrolls past it.
    $.fn.ak_FixObjScroll = function () {
        return this.each(function () {
            var $o = $(this), top = $o.offset().top;
            $(window).scroll(function () {
                var fixed = $(window).scrollTop() > top;
                $o.css(fixed ? { position: 'fixed', top: 0, zIndex: 1000 } : { position: '', top: '', zIndex: '' });
            });
        });
    };
    // Fades the other images while one is hovered and shows its title as a caption below it.
    $.fn.ak_ImageTitleHover = function (o) {
        var $imgs = this;
        return this.each(function () {
            var $img = $(this), title = $img.attr('title');
            $img.wrap($('<span/>').addClass(o.$class_nav_wrapper).css({ position: 'relative', display: 'inline-block' }));
            var $cap = $('<span/>').addClass(o.$class_nav_caption).text(title || '')
                .css({ position: 'absolute', left: 0, top: o.$caption_margin + $img.height(), whiteSpace: 'nowrap' }).hide();
            $img.after($cap).removeAttr('title');
            $img.hover(function () {
                $imgs.not($img).stop().fadeTo(o.$fade_speed, o.$fade_opacity);
                $cap.stop(true, true).fadeIn(o.$caption_speed);
            }, function () {
                $imgs.stop().fadeTo(o.$fade_speed, 1);
                $cap.stop(true, true).fadeOut(o.$caption_speed);
            });
        });
    };
})(jQuery);
