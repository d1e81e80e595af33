<%@ Application Language="vb" Inherits="ASP.global_asax" ClassName="global_asax_aplicacion" %>
