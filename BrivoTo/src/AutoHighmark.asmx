<%@ WebService Language="VB" Class="BrivoTo.Service1" %>
