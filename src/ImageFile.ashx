<%@ WebHandler Language="vb" Class="WELNONO.ImageFile" %>
