<%@ Application Inherits="TableWebControlClientVB.Global" %>
