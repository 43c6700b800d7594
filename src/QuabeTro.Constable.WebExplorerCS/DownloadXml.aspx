<%@ Page Language="C#" AutoEventWireup="false" Inherits="QuabeTro.Constable.WebExplorerCS.DownloadXml" %>
