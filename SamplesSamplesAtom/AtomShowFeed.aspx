<%@ Page Language="C#" AutoEventWireup="false" Inherits="Samples.Samples.Atom.AtomShowFeed" %>
