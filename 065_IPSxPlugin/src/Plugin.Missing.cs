// The missing part of the plug-in assembly IPSxPlugin, written from its callers (bodies of members no job here runs throw NotImplementedException).
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

