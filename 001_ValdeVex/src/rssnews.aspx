<%@ Page Inherits="ValdeVex.RSSNews" %>
