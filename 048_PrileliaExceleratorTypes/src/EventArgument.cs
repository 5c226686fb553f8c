/*
 * Carries a DTO, an exception, an optional cancel flag and a result.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;

public class EventArgument
{
    public object Dto { get; set; }

    public Exception Exeption { get; set; }

    public bool? Cancel { get; set; }

    public bool Result { get; set; }
}
