<%@ Application Inherits="SimplestWebControlClientVB.Global" %>
