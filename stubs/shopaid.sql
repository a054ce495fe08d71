-- Stand-in for the host's database: the tables and the stored function that the host's helpers read,
-- and sample rows for the example run.
drop table if exists setup, stores, store_options, ipo_lines, ipo_headers;

create table setup (client_name text not null);

create table stores (
    store_code int primary key, store_name text not null, store_brand_name text not null default '',
    address1 text not null default '', address2 text not null default '', address3 text not null default '',
    city_name text not null default '', pincode text not null default '', mobile text not null default '',
    land_line text not null default '', fax text not null default '', email text not null default '',
    tin_number text not null default '', cst_number text not null default '');

create table store_options (store_code int, param_key text, option_value text not null, primary key (store_code, param_key));

create table ipo_headers (
    ipo_id serial primary key, ipo_date date not null, series text not null, number int not null,
    store_code int not null, pending boolean not null default false, warehouse_code int not null,
    total_amount numeric(14, 2) not null, total_vat numeric(14, 2) not null, remarks text not null default '');

create table ipo_lines (
    ipo_id int not null references ipo_headers on delete cascade, sno int not null, product_code text not null,
    product_name text not null, quantity numeric(14, 3) not null, uom_unit text not null,
    tax_description text not null, purchase_price numeric(14, 2) not null, total_price numeric(14, 2) not null);

-- The store's details as <StoreDetails><Store .../></StoreDetails>; no row for a code with no store.
create or replace function ssp_GetStoreDetails4PrintOut(code text) returns xml language sql as $$
    select xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        store_name as "StoreName", store_brand_name as "StoreBrandName", address1 as "Address1",
        address2 as "Address2", address3 as "Address3", city_name as "CityName", pincode as "Pincode",
        mobile as "Mobile", land_line as "LandLine", fax as "Fax", email as "Email",
        tin_number as "TINNumber", cst_number as "CSTNumber")))
    from stores where store_code = code::int
$$;

insert into setup values ('Client One');
insert into stores (store_code, store_name, store_brand_name, address1, address2, city_name, pincode, mobile, land_line, email, tin_number, cst_number)
values (1, 'Central Warehouse', 'Fennoren Foods', '14 Dock Road', 'Harbour Estate', 'Chennai', '600001', '9840012345', '044-2522011', 'warehouse@fennoren.test', '33123456789', 'CST/1021'),
       (101, 'Anna Nagar Store', '', '2nd Avenue', '', 'Chennai', '600040', '', '044-2616123', '', '33987654321', '');
insert into ipo_headers (ipo_date, series, number, store_code, warehouse_code, total_amount, total_vat, remarks)
values ('2026-12-01', 'A', 42, 101, 1, 1575.00, 75.00, 'Deliver before the weekend');
insert into ipo_lines values
    (lastval(), 1, 'P1001', 'Basmati Rice 5kg', 2, 'Bag', 'VAT 5%', 450.00, 900.00),
    (lastval(), 2, 'P2040', 'Sunflower Oil 1L', 5, 'Bottle', 'VAT 5%', 120.00, 600.00);
