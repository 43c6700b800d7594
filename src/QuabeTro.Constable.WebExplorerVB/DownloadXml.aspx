<%@ Page Language="C#" AutoEventWireup="false" Inherits="QuabeTro.Constable.WebExplorerVB.DownloadXml" %>
