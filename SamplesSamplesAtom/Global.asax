<%@ Application Inherits="Samples.Samples.Global" %>
