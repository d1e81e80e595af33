/* Stand-in (stubs/realPerson, copied to src/JsLibs/realPerson by setup.sh; see README) for the base file of the jQuery "realPerson" captcha plugin that
   Default.aspx loads before jquery.realperson.js. The stand-in plugin needs no base: empty. */
