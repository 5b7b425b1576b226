<%@ Page Language="C#" Inherits="GetAck_AfterEfile" %>
