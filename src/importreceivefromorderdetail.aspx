<%@ Page AutoEventWireup="false" Inherits="Inventory_ImportReceiveFromOrderDetail" %>
<!DOCTYPE html>
<html>
<head><title>Import receive from order detail</title></head>
<body>
    <form id="form1" runat="server">
        <div id="resultdata" runat="server"></div>
    </form>
</body>
</html>
