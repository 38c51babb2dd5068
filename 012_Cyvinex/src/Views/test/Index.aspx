<%@ Page Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>test</title></head>
<body><h1>test</h1></body>
</html>
