<%@ Application Inherits="QuabeTro.Constable.WebExplorerVB.Global" %>
