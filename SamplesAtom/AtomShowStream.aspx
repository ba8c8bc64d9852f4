<%@ Page Language="C#" AutoEventWireup="true" Inherits="Samples.Atom.AtomShowStream" %>
