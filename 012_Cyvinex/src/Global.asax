<%@ Application Inherits="Cyvinex.WebApiApplication" %>
