// Stands in for the connector framework (DrareNo.Api): the host types the IPSx connector plug-in (065) calls; written by i20 beside i19's files.
using System;
using System.Collections.Generic;

