<%@ Application Inherits="QuabeTro.Constable.WebExplorerCS.Global" %>
