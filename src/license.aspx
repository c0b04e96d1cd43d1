<%@ Page Inherits="License" %>
<!DOCTYPE html>
<html>
<head><title>License</title></head>
<body>
    <form id="form_license" runat="server"></form>
    <div id="div_footer" runat="server">Licensing</div>
</body>
</html>
