// 014's RemoteAgent lives in the add-in side assembly (DVSTAProxyLib), whose proxies share their full names with the
// host items built here: that reference carries the alias proxylib, and only the agent (and its handler types) is taken from it.
extern alias proxylib;
global using RemoteAgent = proxylib::Zendelor.AddIn.AddInManager.RemoteAgent;
global using AddInHandlerType = proxylib::Zendelor.AddIn.EDataHandlerType;
