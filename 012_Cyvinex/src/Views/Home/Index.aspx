<%@ Page Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title><%: ViewData.Eval("Title") %></title></head>
<body><h1><%: ViewData.Eval("Title") %></h1></body>
</html>
