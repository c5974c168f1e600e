<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="HelpShortcuts.aspx.vb" Inherits="WELNONO.UI_HelpShortcuts" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Help</title></head>
<body>
    <p>Type a screen's acronym in the Get It box and press Go to open that screen.</p>
</body>
</html>
