-- Sample data for the stand-in: the accounts of Web.config's credentials and their companies.
-- User ids are stored upper-case, as FindUserId looks them up.
INSERT INTO [aspnet_Users] ([UserId], [UserName], [LoweredUserName]) VALUES
    ('0A1CE000-0000-4000-8000-000000000001', 'alice', 'alice'),
    ('0B0B0000-0000-4000-8000-000000000002', 'bob', 'bob'),
    ('0CA20100-0000-4000-8000-000000000003', 'carol', 'carol');

INSERT INTO [Companies] ([CompanyName], [IsActive], [USERID]) VALUES
    ('Acme Tools', 1, '0A1CE000-0000-4000-8000-000000000001'),
    ('Bolt Supply', 1, '0B0B0000-0000-4000-8000-000000000002'),
    ('Cedar Crafts', 1, '0CA20100-0000-4000-8000-000000000003'),
    ('Closed Carol Co', 0, '0CA20100-0000-4000-8000-000000000003');

INSERT INTO [aspnet_Membership] ([UserId], [IsEmailVerified], [DefaultCompanyID], [AccessLevel], [LogginCount]) VALUES
    ('0A1CE000-0000-4000-8000-000000000001', 1, 1, 'Admin', 0),
    ('0B0B0000-0000-4000-8000-000000000002', 1, 2, 'User', 0),
    ('0CA20100-0000-4000-8000-000000000003', 1, NULL, 'User', 0);

INSERT INTO [Categories] ([CompanyID], [CategoryName], [shortdesc], [description], [subof], [FeaturedImage]) VALUES
    (1, 'Hand Tools', 'Tools for the hand', 'Hammers, saws and pliers', 0, ''),
    (1, 'Power Tools', 'Tools with a motor', 'Drills and grinders', 0, ''),
    (1, 'Hammers', 'Claw and sledge', 'Every kind of hammer', 1, ''),
    (2, 'Fasteners', 'Things that hold', 'Bolts, nuts and screws', 0, ''),
    (2, 'Bolts', 'Hex and carriage', 'Bolts of every size', 4, '');

INSERT INTO [Departments] ([CompanyID], [DepartmentName], [shortdesc], [description], [subof]) VALUES
    (1, 'Sales', 'Sells the goods', 'Counter and phone sales', 0),
    (1, 'Warehouse', 'Keeps the stock', 'Receiving and storage', 0),
    (1, 'Shipping', 'Sends the orders', 'Packing and dispatch', 2),
    (2, 'Purchasing', 'Buys the stock', 'Orders from suppliers', 0),
    (2, 'Accounts', 'Keeps the books', 'Invoices and payments', 0);
