<%@ Application Inherits="iWebOffice.ocx.vb.net.Global" Language="vb" %>
