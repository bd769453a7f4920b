<%@ WebService Language="VB" Class="MUService" %>
