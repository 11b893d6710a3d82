<%@ Page Language="vb" AutoEventWireup="false" Inherits="Logout" %>
