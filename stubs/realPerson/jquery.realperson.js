/* Stand-in (stubs/realPerson, copied to src/JsLibs/realPerson by setup.sh; see README) for the jQuery "realPerson" captcha plugin, written from its caller
   (ASP8.cCaptcha.GetScript): shows a random challenge of `length` characters from `chars` above
   the text box, a link (`regenerate`) for another one, and keeps in the hidden field `hashName`
   the hash of the challenge followed by $.salt, which the server compares with the hash of the
   typed answer: h = h * 33 + character, 32-bit signed, starting at 5381. */
(function ($) {
    function hash(s) {
        var h = 5381;
        for (var i = 0; i < s.length; i++) { h = (h * 33 + s.charCodeAt(i)) | 0; }
        return h;
    }
    $.fn.realperson = function (o) {
        return this.each(function () {
            var input = $(this);
            var reto = $('<span class="realperson-challenge"></span>');
            var otro = $('<a href="#" class="realperson-regen"></a>').text(o.regenerate || '');
            var campo = $('<input type="hidden">').attr('name', o.hashName);
            function nuevo() {
                var t = '';
                for (var i = 0; i < o.length; i++) { t += o.chars.charAt(Math.floor(Math.random() * o.chars.length)); }
                reto.text(t);
                campo.val(hash(t + ($.salt || '')));
            }
            otro.on('click', function (e) { e.preventDefault(); nuevo(); });
            $('<div class="realperson-text"></div>').append(reto, ' ', otro).insertBefore(input);
            campo.insertAfter(input);
            nuevo();
        });
    };
})(jQuery);
