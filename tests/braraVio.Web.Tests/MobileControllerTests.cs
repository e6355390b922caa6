/*
 * Checks that MobileController's Adressen action, on an anonymous request, returns a view whose
 * navigation model keeps the given key as its current record.
 */
using System.Web.Mvc;
using braraVio.Web.Controllers;
using braraVio.Web.Models;
using Xunit;

[Collection("site")]
public sealed class MobileControllerTests
{
    [Fact]
    public void TheAddressPage_SelectsTheAddressOfTheRoute()
    {
        Site.NewRequest();
        var mobile = Site.Controller<MobileController>();

        var page = (ViewResult)mobile.Adressen("5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1");

        Assert.Equal("5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1", ((MobileNavigationModel)page.Model).CurrentOid);
    }
}
