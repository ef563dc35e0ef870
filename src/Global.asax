<%@ Application Codebehind="Global.asax.vb" Inherits="RenleTec.Global" %>
