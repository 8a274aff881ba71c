/*
 * Marks a method with the claim names it requires; the claims are copied into a list, empty when
 * none are given.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dispatcher
{
	[AttributeUsage(AttributeTargets.Method, Inherited = true, AllowMultiple = false)]
	public class AuthorizeClaimsAttribute : Attribute
	{
		public List<string> lstClaims { get; }
		public AuthorizeClaimsAttribute(params string[] claims)
		{
			lstClaims = claims.ToList();
		}
	}
}
