<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFSGExcel.aspx.vb" Inherits="WFSGExcel" %>
