<%@ Application Inherits="ministatnet_reports.Global" %>
