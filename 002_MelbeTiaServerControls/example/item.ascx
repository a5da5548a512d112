<%@ Control %>
Fourth item, from a user control: <%= DateTime.Now.ToString("HH:mm:ss") %>
