<%@ Application Inherits="Samples.Global" %>
