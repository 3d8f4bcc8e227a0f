<%@ WebHandler Class="Stubs.SignIn" %>
