/*
 * Looks up a web cash desk in a company's configuration on behalf of a session. Each public
 * overload builds a match predicate from its inputs and passes it, with the company code, to the
 * private helper, which loads that company's config and returns the first matching desk. The
 * overload then logs the search and its result at Info level. On a miss it throws an Exception
 * carrying the search key, so callers never receive null. The session logger and application proxy
 * come from fields inherited from the base class.
 */
using GDta.GDeclaration;
using GDta.GDTAPersist;
using System;
using System.Linq;
using GWSDTAService;

namespace GWSDTAService370
{
    internal class SessionProxy : GWSDTAService.AbstractSessionProxy
    {
        public SessionProxy(GWSDTAService.Session session, GWSDTAService.IApplicationProxy appProxy)
            : base(session, appProxy) { }

        public WebCashDesk370 GetWebCashDesk(string companyCode, int domain, int cashDeskNumber)
        {
            // The message is created before the search so that the result and client id can be
            // appended to it afterwards.
            var traceInfo = new GWSDTAService.MessageBuilder($"Proxy: Search webCashDesk with contractorId='{domain}' and ticketSellerId='{cashDeskNumber:00}'");

            var info = new { CompanyCode = companyCode, ContractorId = domain, CashDeskNumber = cashDeskNumber };
            // Only this overload trims the requested company code; the stored code is not trimmed.
            // The ticket seller id is matched against the desk number formatted to at least two
            // digits, so 5 matches "05" and 123 matches "123".
            Func<WebCashDesk370, bool> predicate = w => w.CompanyCode.OrEmptyIfNull() == companyCode.OrEmptyIfNull().Trim()
                && w.ContractorId == info.ContractorId
                && w.TicketSellerId.OrEmptyIfNull() == info.CashDeskNumber.ToString("00").OrEmptyIfNull();
            var result = GetWebCashDesk(companyCode, predicate);

            traceInfo.AppendSearchResult(result);
            if (result != null)
                traceInfo.Append($"clientId='{result.ClientID}'");

            // The search is logged before any throw, so misses also appear in the trace.
            _session.Logger.Trace(GWSDTAService.LogLevel.Info, traceInfo);

            if (result == null)
                throw new Exception(new GWSDTAService.MessageBuilder("WebCashDesk not found", $"{info.CompanyCode}-{info.ContractorId}-{info.CashDeskNumber:00}").ToString());

            return result;
        }

        public WebCashDesk370 GetWebCashDesk(string companyCode)
        {
            var traceInfo = new GWSDTAService.MessageBuilder($"Proxy: Search webCashDesk for company='{companyCode}'");

            // Matches on company code alone, so the first desk in the config's list wins when a
            // company has several.
            Func<WebCashDesk370, bool> predicate = w => w.CompanyCode.OrEmptyIfNull() == companyCode.OrEmptyIfNull();
            var result = GetWebCashDesk(companyCode, predicate);

            traceInfo.AppendSearchResult(result);
            if (result != null)
                traceInfo.Append($"clientId='{result.ClientID}'");

            _session.Logger.Trace(GWSDTAService.LogLevel.Info, traceInfo);

            if (result == null)
                throw new Exception(new GWSDTAService.MessageBuilder("WebCashDesk not found", companyCode).ToString());

            return result;
        }

        public WebCashDesk370 GetWebCashDesk(string companyCode, string ticketSellerId)
        {
            var traceInfo = new GWSDTAService.MessageBuilder($"Proxy: Search webCashDesk for company='{companyCode}' and ticketSellerId='{ticketSellerId}'");

            // Here the ticket seller id is compared verbatim, with no zero padding, so "5" does
            // not match a stored "05".
            Func<WebCashDesk370, bool> predicate = w => w.CompanyCode.OrEmptyIfNull() == companyCode.OrEmptyIfNull()
                && w.TicketSellerId.OrEmptyIfNull() == ticketSellerId.OrEmptyIfNull();
            var result = GetWebCashDesk(companyCode, predicate);

            traceInfo.AppendSearchResult(result);
            if (result != null)
                traceInfo.Append($"clientId='{result.ClientID}'");

            _session.Logger.Trace(GWSDTAService.LogLevel.Info, traceInfo);

            if (result == null)
                throw new Exception(new GWSDTAService.MessageBuilder("WebCashDesk not found", $"{companyCode}-{ticketSellerId}").ToString());

            return result;
        }

        /// <summary>
        /// The company code selects the config, and the predicate then checks it again against each
        /// desk.
        /// </summary>
        private WebCashDesk370 GetWebCashDesk(string companyCode, Func<WebCashDesk370, bool> predicate)
        {
            Config config = _appProxy.GetConfig(companyCode);
            // A missing config, a type other than eAC_370, or a config not exactly of type Config370
            // (a subclass also fails) yields null, which the public overloads turn into a "not
            // found" exception.
            if (config?.ACType != EControlType.eAC_370
                || config.GetType() != typeof(Config370))
                return null;

            // OfType drops entries that are not WebCashDesk370, and FirstOrDefault returns the
            // first match in list order or null.
            return ((Config370)config).WebCashDesks.OfType<WebCashDesk370>().FirstOrDefault(predicate);
        }
    }
}
